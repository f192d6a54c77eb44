Option Explicit On
Option Strict On
Option Infer Off

#Region "General Enums"

''' <summary>
''' The two numbered blocks in this enum are kept apart by range alone. Values 1000 to 1002 are the
''' Action_ lists and 2001 to 2049 are categories, so the number alone tells which block a value
''' belongs to.
''' </summary>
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
    ''' <summary>
    ''' Category_Windows closes the block at 2049. A category appended after it becomes 2050 and
    ''' shifts nothing, unlike one inserted earlier.
    ''' </summary>
    Category_Windows
End Enum

''' <summary>
''' None is 0, the value of a group that was never set, and EmulatorKeys is 1. That number is
''' unrelated to Category_EmulatorKeys (2011) in genmActionKeywordLists, so the two enums cannot be
''' cast into each other.
''' </summary>
Public Enum genmActionLibraryGroup
    None
    EmulatorKeys
End Enum

''' <summary>
''' NoChange is 0, so an unset selection leaves the item as it is. Toggle is 1, [Select] 2 and
''' DeSelect 3. Select is bracketed because it is a Visual Basic keyword.
''' </summary>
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
    ''' <summary>
    ''' The six comparisons count up from here. Each OrEqualTo form sits one above its strict form
    ''' (IsLessThan 1, IsLessThanOrEqualTo 2; IsGreaterThan 3, IsGreaterThanOrEqualTo 4), and
    ''' IsNotEqualTo 6 sits one above IsEqualTo 5.
    ''' </summary>
    IsLessThan = 1
    IsLessThanOrEqualTo
    IsGreaterThan
    IsGreaterThanOrEqualTo
    IsEqualTo
    IsNotEqualTo
End Enum

''' <summary>
''' Every value is explicit, so line order does not matter. UnexpectedError at 0 is what an unset
''' result reads, so a result that was never filled in does not compare equal to Success (1).
''' </summary>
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

''' <summary>
''' The last four members are aliases. Invalid is 0, the next two are 1 (Blue) and the last is 4,
''' which DefaultTheme and the fourth counted colour theme also hold. Enum.ToString on a value
''' shared by several names returns one of them, so a saved theme read back as text may not carry
''' the name that was stored.
''' </summary>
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
    ''' <summary>
    ''' The three explicit members at 5, 6 and 7 sit just above the counted colour themes, which end
    ''' at 4. A colour theme added after the fourth would become 5 and collide with
    ''' gintTHEME_REPORT.
    ''' </summary>
    gintTHEME_REPORT = 5
    modAutoTheme = 6
    modWeekdayTheme = 7
    Invalid = Unknown
    FOXTECH_V3 = Blue
    genmAppTheme_Tronic = Blue
    FOXTROT = DefaultTheme
End Enum

''' <summary>
''' Unknown is 0 and the three modes follow at 1, 2 and 3. One name appears both here, at 2, and in
''' genmAppThemes, at -1, so the two enums cannot be converted through their numbers.
''' </summary>
Public Enum genmApplicationlMode
    Unknown
    Foxtrot
    FoxBot
    FoxHub
End Enum

''' <summary>
''' Unknown is 0 and the arrangements count from 1: Vertical 1, Horizontal 2, Tiled 3 and Cascade 4.
''' The blank line does not break the count.
''' </summary>
Public Enum genmArrangeWorkbookStyle
    Unknown

    Vertical
    Horizontal
    Tiled
    Cascade
End Enum

''' <summary>
''' StandardProfiles at 0 is the default method and ActiveDirectoryProfiles is 1. The three aliases
''' only rename these two values, so there are two distinct methods behind five names.
''' </summary>
Public Enum genmAuthenticationMethods
    StandardProfiles
    ActiveDirectoryProfiles
    Auth_Method_Provided = StandardProfiles
    authWindows = ActiveDirectoryProfiles
    genmAuthenticationMethod_LDAP = ActiveDirectoryProfiles
End Enum

''' <summary>
''' Unknown is 0, so a state that was never set is neither on nor off. [On] is 1 and Off is 2; On is
''' bracketed because it is a Visual Basic keyword.
''' </summary>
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

    ''' <summary>
    ''' This block starts at 1001, not at its round base. The other blocks put their first member on
    ''' the base itself (2000, 3000, 4000, 5000).
    ''' </summary>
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


    ''' <summary>
    ''' The 3000 and 4000 blocks hold only their base value. A member added after either base would
    ''' become 3001 or 4001.
    ''' </summary>
    FoxtrotExtender = 3000


    FoxtrotLegacy = 4000


    ''' <summary>
    ''' The BotMgt_ members run from 5001 to 5005, and the explicit numbers from 5006 to 5010
    ''' continue straight after BotMgt_APIAccess. A new BotMgt_ member inserted after APIAccess
    ''' would therefore take 5006 and share it with enmBF_ER.
    ''' </summary>
    FoxBot = 5000
    BotMgt_UnattendedBots
    BotMgt_CentralDashboard
    BotMgt_Scheduler
    BotMgt_Triggers
    BotMgt_APIAccess

    enmBF_ER = 5006
    enmBF_Review = 5007
    FeatureBlk_FTMgr_MaxNbrQueueItems = 5008
    FeatureBlk_FTMgr_NoLicCfg = 5009
    FT_HISTORY_PANEL = 5010
    ''' <summary>
    ''' The aliases from here add names, not values. enmBF_Fox_OCR is 2009, DatabaseConnections
    ''' 2014, FT_SCHEDULE_PANEL 5003 and FT_TRIGGERS 5004, and None reads 0 like Unknown.
    ''' </summary>
    None = Unknown
    enmBF_Fox_OCR = RPA_OCRActions
    Browser_BrowseIntranet = Foxtrot_BrowserIntranetTargeting
    DatabaseConnections = Foxtrot_SQLActions
    enmBF_FOXBOT = FoxBot
    FT_SCHEDULE_PANEL = BotMgt_Scheduler
    FT_TRIGGERS = BotMgt_Triggers
End Enum

''' <summary>
''' Every value is explicit, so reordering lines leaves the numbers unchanged.
''' </summary>
Public Enum genmBotRunState
    ''' <summary>
    ''' Unknown at 0 is what an unset state reads. Five aliases further down also resolve to 0,
    ''' among them None and Not_Checked.
    ''' </summary>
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
    [Error] = 16
    Stopping = 17
    AddedToQueue = 18
    After_Task = 19
    Assigning = 20
    AutomationIsDown = 21
    Bot_Error = 22
    BotRunState_Archive = 23
    BotRunState_Check_In = 24
    BotRunState_Configure = 25
    BotRunState_RegisterQItem = 26
    BotRunState_Rest = 27
    BotRunState_Software = 28
    Check = 29
    Faulted = 30
    Framework_Version_Mismatch = 31
    genmBotRunState_MonitoredWakeup_Requeueing = 32
    genmBotRunState_UnexpectedlyClosed = 33
    genmBotRunState_WaitCancelled = 34
    genmBotRunState_Waiting_To_Holding = 35
    genmBotRunState_WaitingForDemonThread = 36
    Idle = 37
    InitializingService = 38
    LoadScriptProjectSuccess = 39
    LOCKED = 40
    LossOfComm = 41
    MM_BRS_NOTACTIVATED = 42
    MonitorEmail = 43
    MonitorProcess = 44
    Processing = 45
    ''' <summary>
    ''' Value 46 has no name: Processing is 45 and this member is 47. Casting 46 to this enum gives
    ''' a value that Enum.IsDefined reports as undefined.
    ''' </summary>
    STILL_ALIVE_BOT_RUNNING_JOB = 47
    STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM = 48
    STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN = 49
    ToOld = 50
    Update_Running_Bot = 51
    venmBotRunStateNoScanYet = 52
    WaitingForComputerAccess = 53
    WaitingForRun = 54
    Warning = 55
    ''' <summary>
    ''' Every member from here on is an alias of a value above. Because several names share each
    ''' value, Enum.ToString returns one of them and the declaration does not fix which, so states
    ''' are compared by value, not by text.
    ''' </summary>
    BotRunState_NA = Unknown
    enmBRS_Unknown = Unknown
    MM_BRS_UNDETERMINED = Unknown
    None = Unknown
    Not_Checked = Unknown
    Connect = Connecting
    Reconnecting = Connecting
    ''' <summary>
    ''' Offline (2) gathers nine aliases, including termination, kills and the shutdown-complete
    ''' cases. STILL_ALIVE_BOT_SHUTDOWN reads 2, but
    ''' STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN has its own value, 49.
    ''' </summary>
    BotRunState_Terminated = Offline
    Disconnected = Offline
    enmBRS_Offline = Offline
    genmBotRunState_NotRunning = Offline
    Killed = Offline
    NOT_RUNNING_BOT_SHUTDOWN_COMPLETE = Offline
    NOT_RUNNING_FOLDER_WATCH_SHUTDOWN_COMPLETE = Offline
    STILL_ALIVE_BOT_SHUTDOWN = Offline
    STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN = Offline
    Connected = Online
    enmBRS_Online = Online
    BotRunState_Launch = Starting
    Load = Starting
    MM_BRS_INITIALIZING = Starting
    MM_BRS_STARTING = Starting
    Start = Starting
    Started = Starting
    BotRunState_Idle = Ready
    STILL_ALIVE_BOT_READY = Ready
    ' The bot recovered from an error pulls the hub's next record: it is ready.
    PullQueueSuccess = Ready
    ''' <summary>
    ''' Sending_Project is an alias of ReceivingProject (6), so the sending and receiving sides of a
    ''' project transfer read as the same state.
    ''' </summary>
    ReceivingJobFromServer = ReceivingProject
    Sending_Project = ReceivingProject
    BotRunState_Fetch = ReceivingRecord
    ReceivingRecordFromServer = ReceivingRecord
    ''' <summary>
    ''' ProcessingRecord aliases Running (9), while Processing above is a separate state at 45. The
    ''' two names do not compare equal.
    ''' </summary>
    ExecuteTask = Running
    genmBotRunState_Running = Running
    MM_BRS_WORKING = Running
    ProcessingRecord = Running
    Run = Running
    Running_RunTab = Running
    STILL_ALIVE_BOT_RUNNING = Running
    STILL_ALIVE_BOT_SELECTING_QUEUE_ITEM = Running
    Working = Running
    genmBotRunState_Waiting = Waiting
    MM_BRS_WAITING = Waiting
    WAIT_3_FoxBotVerification = Waiting
    WaitingForClaim = Waiting
    ''' <summary>
    ''' Complete (11) gathers the finished names, among them Success and
    ''' SoloJobFinished_Successfully. SoloJobFinished_ManuallyAborted instead reads Stopped (12),
    ''' and venmBotRunStateCompleteWithErrors reads [Error] (16).
    ''' </summary>
    BotRunState_Finished = Complete
    CloseToMgrSuccess = Complete
    Completed = Complete
    genmBotRunState_Done = Complete
    MM_BRS_COMPLETED = Complete
    ' The bot's run tab is idle after a solo job it finished: the hub's Success.
    Idle_RunTab = Complete
    SoloJobFinished = Complete
    SoloJobFinished_Successfully = Complete
    Success = Complete
    genmBotRunState_Cancelled = Stopped
    MM_BRS_ABORTED = Stopped
    MM_BRS_STOPPED = Stopped
    ' The bot's record run that an action error stopped: the hub counts the bot as errored for the item.
    CloseByMgrError = Stopped
    SoloJobFinished_ManuallyAborted = Stopped
    ''' <summary>
    ''' Both aliases of Resetting, MM_BRS_RETRY_REQUESTED and Running__Restarting, read 13.
    ''' </summary>
    MM_BRS_RETRY_REQUESTED = Resetting
    Running__Restarting = Resetting
    ConnectionErrorPaused = Paused
    genmBotRunState_Holding = Paused
    MM_BRS_PAUSED = Paused
    Paused_RunTab = Paused
    ' The bot's record run that a pause stopped: the hub waits for its resume.
    CloseToMgrErrorActive = Paused
    STILL_ALIVE_BOT_PAUSED_JOB = Paused
    STILL_ALIVE_BOT_PAUSED_QUEUE_ITEM = Paused
    ''' <summary>
    ''' venmBotRunStateCompleteWithErrors is [Error] (16), not Complete (11), so a run that finished
    ''' with errors compares equal to an error state.
    ''' </summary>
    BotRunState_Error = [Error]
    Error_RunTab = [Error]
    Errored = [Error]
    Exception = [Error]
    genmBotRunState_UnhandledError = [Error]
    MM_BRS_ERROR = [Error]
    venmBotRunStateCompleteWithErrors = [Error]
    ''' <summary>
    ''' MM_BRS_STOPPING is the only alias of Stopping (17). MM_BRS_STOPPED is different: it reads
    ''' Stopped (12).
    ''' </summary>
    MM_BRS_STOPPING = Stopping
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
    botRecognitionError = 24
    BotRunning = 25
    BotRunState_Detail_ActivateRecording = 26
    BotRunState_Detail_BotAttached = 27
    BotRunState_Detail_Next = 28
    BotRunState_Detail_Pause = 29
    BotRunState_Detail_Previous = 30
    BotRunState_Detail_Reboot = 31
    BotRunState_Detail_Recovery = 32
    BotRunState_Detail_ShutDown = 33
    ''' <summary>
    ''' Value 35 has no name, since BotView is 34 and botWarningOccurred is 36. A stored 35 is
    ''' undefined in this enum.
    ''' </summary>
    BotView = 34
    botWarningOccurred = 36
    botWindowNotFoundError = 37
    ExecuteAPIScript = 38
    ExecuteDataScript = 39
    ExecuteExit = 40
    ExecuteHeader = 41
    ExecuteItem = 42
    ''' <summary>
    ''' ExecuteTask here is 43, while the genmBotRunState member of the same name reads Running (9).
    ''' The shared name does not mean a shared number.
    ''' </summary>
    ExecuteTask = 43
    Firewall_Inbound_Rule_Wrong = 44
    Framework_License_Invalid = 45
    genmBotRunState_Detail_Cancelled = 46
    genmBotRunState_Detail_ProjectLoadSharedFileMapCreationFailure = 47
    genmBotRunState_Detail_WaitCancelled = 48
    Instantiate = 49
    Missing_Firewall_Inbound_Rule_Fix_It_For_Me = 50
    MM_BRSD_RECONNECT_CONNECT_APP_HARD = 51
    MM_BRSD_RECONNECT_CONNECT_APP_SOFT = 52
    MM_BRSD_RECONNECT_CONNECTSFAIL = 53
    MM_BRSD_RECONNECTING = 54
    Must_Update_Run_Package = 55
    Paused2_RunTab = 56
    Paused3_RunTab = 57
    PC_offline = 58
    RUNNING_CLOSING_PROGRAM = 59
    RunningNormalTask_RunTab = 60
    RunScriptToBBExecuteTask = 61
    Service_Missing_Fix_It_Error = 62
    Service_Missing_Fix_It_Not_Run = 63
    Service_Missing_Fix_It_Pending = 64
    Status_Mismatch = 65
    ''' <summary>
    ''' The aliases from here add names, not values. NotSet and the other two Unknown aliases read
    ''' 0, while Connected_Idle and Status_Ready read None (1), so an unset detail differs from an
    ''' idle one.
    ''' </summary>
    enmBRSD_Unknown_Docid = Unknown
    NotSet = Unknown
    venmBotRunState_DetailNothing = Unknown
    Connected_Idle = None
    IdleNormal_RunTab = None
    Status_Ready = None
    ' The bot's record run that ended normally: it is ready for the hub's next record.
    BotViewOffload = None
    CloseProject_No_Error = Success
    genmBotRunState_Detail_Done = Success
    SoloJobFinished_Successfully = Success
    CommunicationFailed = ServiceConnectionFailed
    Disconnected_ServiceNotRunning = ServiceConnectionFailed
    MM_BRSD_RECONNECTFAIL = ServiceConnectionFailed
    License_Invalid = NoLicense
    genmBotRunState_Detail_ProjectLoadBotProjectTempCopyFailure = NoProject
    ProjectLoadFailed = NoProject
    Err_NoDBRecord = NoDatabaseRecord
    ''' <summary>
    ''' Seven names fold into ErrorWhileRunning (14), including SoloJobFinished_NotSuccessfully. A
    ''' manually aborted solo job reads PausedByUser (19) here, and its PAUSED_BY_MGR form reads
    ''' PausedByMgr (20).
    ''' </summary>
    BotError = ErrorWhileRunning
    botErrorOccurred = ErrorWhileRunning
    Error_Occurred = ErrorWhileRunning
    ErrorState_Detail_RunTab = ErrorWhileRunning
    genmBotRunState_Detail_UnhandledError = ErrorWhileRunning
    MM_BRSD_QUEUEITEM_BUSINESSLOGIC_ERROR = ErrorWhileRunning
    SoloJobFinished_NotSuccessfully = ErrorWhileRunning
    Bot_Not_Responding = FoxBotStoppedCommunicating
    BotClosed = FoxBotIsClosed
    genmBotRunState_Detail_UnexpectedlyClosed = FoxBotIsClosed
    BotPaused = PausedByUser
    botUserInterrupted = PausedByUser
    MM_BRSD_PAUSED = PausedByUser
    ''' <summary>
    ''' SoloJobFinished_ManuallyAborted is PausedByUser (19) in this enum but Stopped (12) in
    ''' genmBotRunState. The same name carries different meanings in the state and the detail.
    ''' </summary>
    SoloJobFinished_ManuallyAborted = PausedByUser
    SoloJobFinished_ManuallyAborted_PAUSED_BY_MGR = PausedByMgr
    CloseMe = ClosedByCloseMeAction
    IdleCloseMeAction_RunTab = ClosedByCloseMeAction
End Enum

Public Enum genmBotStatusForSpecificUser
    ''' <summary>
    ''' Invalid is 0, so an unset value of this type reads Invalid rather than Unknown.
    ''' </summary>
    Unknown = -1
    Invalid = 0
    Valid = 1
End Enum

''' <summary>
''' Unknown is 0, Small 1, Large 2 and GridView 3. Grid is a second name for 3.
''' </summary>
Public Enum genmBotTileSize
    Unknown 'Not Used or Defined But There Just In Case
    Small
    Large
    GridView
    Grid = GridView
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
    ''' <summary>
    ''' The aliases reuse the event numbers: ProjectToBot and ReceiveProject are 1,
    ''' CopyProjectFromShare 2, GetBotRunState 5, ProcessSoloJob 8, PauseBot 10 and ResumeBot 11.
    ''' </summary>
    ProjectToBot = SendProjectToBot
    ReceiveProject = SendProjectToBot
    CopyProjectFromShare = SendProjectToBot_UsingSharedFolder
    GetBotRunState = RequestBotRunSate
    ProcessSoloJob = RunSoloJob
    PauseBot = PauseRunningBot
    ResumeBot = ResumeRunningBot
End Enum

''' <summary>
''' Unknown is 0, then the sixteen colours count from Maroon 1 to Black 16. bclrRed repeats Red's 2
''' and bclrInvalid_00000 repeats 0.
''' </summary>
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
    bclrInvalid_00000 = Unknown
    bclrRed = Red
End Enum

''' <summary>
''' Unknown is 0, Seconds 1 and Milliseconds 2. bdpltypeTimed is an alias of Seconds, so a timed box
''' reads as one measured in seconds.
''' </summary>
Public Enum genmBoxDisplayTimeType
    Unknown
    Seconds
    Milliseconds
    bdpltypeInvalidNone = Unknown
    bdpltypeTimed = Seconds
End Enum

''' <summary>
''' Unknown is 0, then Tiny 1, Small 2, Medium 3 and Large 4. bthkMedium renames 3.
''' </summary>
Public Enum genmBoxThickness
    Unknown
    Tiny
    Small
    Medium
    Large
    bthkInvalid_00000 = Unknown
    bthkMedium = Medium
End Enum

''' <summary>
''' None here is 1, a real member distinct from the unset 0, which is Unknown. btrnsTransparent is
''' an alias of Some (2).
''' </summary>
Public Enum genmBoxTransparency
    Unknown
    None
    Some
    Very
    btrnsInvalid_00000 = Unknown
    btrnsTransparent = Some
End Enum

''' <summary>
''' NoChange is 0 and therefore the default behaviour. OnThenOff is 1 and OnAndStayOn is 2.
''' </summary>
Public Enum genmBringTopMostBehavior
    NoChange 'Setting will be "RestoreCurrent" 
    OnThenOff 'Setting will be "RestoreOnClose_AllBots"
    OnAndStayOn 'Setting will be "RestorePermanentlyEnabled_AllBots"
End Enum

''' <summary>
''' Ready is 0, so a status that was never set reads Ready, not Loading. Loading is 1 and
''' Loading_ShellWindows_WindowRegistered is 2.
''' </summary>
Public Enum genmBrowserStatus
    Ready
    Loading
    Loading_ShellWindows_WindowRegistered
End Enum

''' <summary>
''' The first member is 0 and therefore the default target; the second is 1.
''' </summary>
Public Enum genmBrowserTarget
    InternetExplorer
    AttachmateReflection
End Enum

''' <summary>
''' Unknown is 0, WaitUpTo 1 and WaitForever 2. In genmTiming the alias WaitForever reads 3, so the
''' same name stands for different numbers in the two enums.
''' </summary>
Public Enum genmBrowserTiming
    Unknown
    WaitUpTo
    WaitForever
End Enum

''' <summary>
''' Unknown is 0, then the browser kinds run from 1 to 8 in declaration order, with WindowsExplorer
''' last at 8.
''' </summary>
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

''' <summary>
''' Unknown is 0, Code 1 and File 2. ScriptFile is another name for File.
''' </summary>
Public Enum genmCSharpMethod
    Unknown
    Code
    File
    ScriptFile = File
End Enum

''' <summary>
''' BestMatch is 0 and therefore the default. WholeCaption is 1, LeadingChars 2 and TrailingChars 3.
''' </summary>
Public Enum genmCaptionValidation
    BestMatch
    WholeCaption
    LeadingChars
    TrailingChars
End Enum

''' <summary>
''' NoChange is 0, so text is left alone unless a case is set. AllUpper is 1, AllLower 2 and
''' FirstUpper 3.
''' </summary>
Public Enum genmCaseAdjustment
    NoChange
    AllUpper
    AllLower
    FirstUpper
End Enum


''' <summary>
''' The three upper-case aliases map onto the same three values: NOT_AVAILABLE is -1, EXACT_MATCH is
''' 0 and PARTIAL_TO_RIGHT is 1, the value of Leading.
''' </summary>
Public Enum genmClassNameMatchType
    ''' <summary>
    ''' ExactMatch is 0 and therefore the default. Ignore has to be set explicitly.
    ''' </summary>
    Ignore = -1
    ExactMatch
    Leading
    NOT_AVAILABLE = Ignore
    EXACT_MATCH = ExactMatch
    PARTIAL_TO_RIGHT = Leading
End Enum

''' <summary>
''' Unknown is 0, then SpecificCredentials 1, AllExceptSpecificCredentials 2 and AllCredentials 3,
''' which the genmCCCT_ aliases repeat. genmDeleteCredentialDeleteType gives the same three scopes
''' the same three numbers.
''' </summary>
Public Enum genmClearCredentialClearType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
    genmCCCT_Specific = SpecificCredentials
    genmCCCT_Except = AllExceptSpecificCredentials
    genmCCCT_All = AllCredentials
End Enum

''' <summary>
''' Unknown is 0, All 1, Username 2, Password 3 and Fields 4. All is a member in its own right at 1,
''' distinct from the unset 0.
''' </summary>
Public Enum genmClearCredentialElement
    Unknown
    All
    Username
    Password
    Fields
End Enum

''' <summary>
''' This enum follows the credential clear types' layout: SpecificField 1, UnselectedFields 2 and
''' AllFields 3. genmCFCT_Except names the unselected case.
''' </summary>
Public Enum genmClearFieldClearType
    Unknown
    SpecificField
    UnselectedFields
    AllFields
    genmCFCT_Specific = SpecificField
    genmCFCT_Except = UnselectedFields
    genmCFCT_All = AllFields
End Enum

''' <summary>
''' Unknown is 0, CurrentRecord 1, AllRecords 2, RecordRange 3 and ExactRecord 4. genmTargetRecord
''' numbers its choices from 0 in a different order (current 0, all 3, exact 4), so the two do not
''' convert by value.
''' </summary>
Public Enum genmClearFieldTargetRecord
    Unknown
    CurrentRecord
    AllRecords
    RecordRange
    ExactRecord
    genmCFTR_Current = CurrentRecord
    genmCFTR_All = AllRecords
    genmCFTR_Range = RecordRange
    genmCFTR_Specific = ExactRecord
End Enum

''' <summary>
''' ClearInputInhibit is 0, so clearing is what an unset setting means. DoNotClearInputInhibit has
''' to be chosen explicitly, at 1.
''' </summary>
Public Enum genmClearInputInhibitSettings
    ClearInputInhibit
    DoNotClearInputInhibit
End Enum

''' <summary>
''' This enum has the same 0 to 3 layout as genmClearCredentialClearType, applied to variables.
''' </summary>
Public Enum genmClearVariableClearType
    Unknown
    SpecificVariables
    AllExceptSpecificVariables
    AllVariables
    genmClearVariableClearTypeName = SpecificVariables
    genmClearVariableClearTypeAllExcept = AllExceptSpecificVariables
    genmClearVariableClearTypeAll = AllVariables
End Enum

''' <summary>
''' Toggle is 0 and therefore the default. Check is 1 and Uncheck is 2.
''' </summary>
Public Enum genmClickActionClickType
    Toggle
    Check
    Uncheck
End Enum

''' <summary>
''' Unknown is 0, then LeftClick 1 up to SuperClick 8 in declaration order. Hover and the
''' mouse-down, mouse-up and move kinds lie between DoubleClick (3) and SuperClick.
''' </summary>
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

''' <summary>
''' Unknown is 0, Cut 1, Past 2 and Move 3, then the undo forms in the same order. Each undo member
''' therefore sits three above its action: UndoCut 4, UndoPast 5, UndoMove 6. The two aliases rename
''' Move and UndoMove.
''' </summary>
Public Enum genmClipboardActionType
    Unknown
    Cut
    Past
    Move
    UndoCut
    UndoPast
    UndoMove
    genmClipboardMoveActions = Move
    genmClipboardUndoMoveActions = UndoMove
End Enum

Public Enum genmCloseAppSaveOptions
    ''' <summary>
    ''' No member is 0, so an unset value matches none of the three options.
    ''' </summary>
    SaveChanges = 1
    DiscardChanges = 2
    PromptToSave = 3
    genmCloseAppSaveOptionsSave = SaveChanges
    genmCloseAppSaveOptionsDontSave = DiscardChanges
    genmCloseAppSaveOptionsPrompt = PromptToSave
End Enum


''' <summary>
''' Legacy is 0 and therefore the default key type. Credential is 1.
''' </summary>
Public Enum genmCollectionKeyType
    Legacy
    Credential
End Enum

''' <summary>
''' Unknown is 0, Left 1 and Center 2. No member is named Right: right alignment exists only as
''' COLUMN_RIGHT_ALIGNED at an explicit 3, while COLUMN_LEFT_ALIGNED renames Left.
''' </summary>
Public Enum genmColumnHorizontalAlignment
    Unknown

    Left
    Center
    COLUMN_RIGHT_ALIGNED = 3
    COLUMN_LEFT_ALIGNED = Left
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
    ''' <summary>
    ''' The switches count from enmAdd at 1 to enmServer at 17. They run alphabetically up to
    ''' enmSetStartup (12); the five after it, 13 to 17, are out of that order. A switch inserted in
    ''' alphabetical place would renumber every switch after it.
    ''' </summary>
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


''' <summary>
''' GenericYesNo is 0 and the default. The rest run alphabetically from AddCallToNextScript 1 to
''' Wait 15, so a prompt added in alphabetical place shifts every later value.
''' </summary>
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


''' <summary>
''' Add is 0 and therefore the default view. Replace is 1.
''' </summary>
Public Enum genmConnectableObjectDetectedFormView
    Add
    Replace
End Enum

''' <summary>
''' Unknown is 0 and General 1, then the control kinds 2 to 11 end with ReflectionScreen. The cell,
''' column, row, sheet and workbook members follow at 12 to 16, the Hllapi and Pdf members at 17 to
''' 20, and ExcelTable, Grid and Toolbar are appended at 21 to 23.
''' </summary>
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
    ''' <summary>
    ''' ExcelTable is 21, well away from the other cell-to-workbook members at 12 to 16, because it
    ''' is declared after PdfNode. ceExcelTable follows it to 21.
    ''' </summary>
    ExcelTable
    Grid
    Toolbar
    ''' <summary>
    ''' The ce aliases restate existing values: ceControlNone is 0 and ceExcelCell to
    ''' ceExcelWorkbook are 12 to 16. ceExcelSheets names ExcelSheet (15) despite the plural.
    ''' </summary>
    ceControlNone = Unknown
    ceExcelCell = ExcelCell
    ceExcelColumn = ExcelColumn
    ceExcelRow = ExcelRow
    ceExcelSheets = ExcelSheet
    ceExcelWorkbook = ExcelWorkbook
    ceExcelTable = ExcelTable
End Enum

''' <summary>
''' Success is 0, so a result that was never set reads as success, as do the aliases
''' genmConvertSuccessful and NoError. The failures count on from 1 without a break at the blank
''' line: InvalidOutputFilename is 3 and the last failure is 9.
''' </summary>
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
    genmConvertSuccessful = Success
    NoError = Success
End Enum

''' <summary>
''' Unknown is 0, FirstColumn 1, LastColumn 2 and SpecificColumn 3. Beginning, Ending and Previous
''' are aliases, and Previous reads as the specific-column 3.
''' </summary>
Public Enum genmCreateListColumnColumnPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstColumn
    LastColumn
    SpecificColumn
    Beginning = FirstColumn
    Ending = LastColumn
    Previous = SpecificColumn
End Enum

''' <summary>
''' This enum has the same 1 to 3 layout as the column positions. Only Beginning and Current are
''' aliased here, with Current meaning SpecificRow (3); there is no Ending alias.
''' </summary>
Public Enum genmCreateListRowRowPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstRow
    LastRow
    SpecificRow
    Beginning = FirstRow
    Current = SpecificRow
End Enum

''' <summary>
''' Unknown is 0, Comma 1, Pipe 2, Semicolon 3, [Space] 4, Tab 5 and Other 6. genmOpenData_Delimiter
''' puts comma at 0 and other-char at 1, so across the two enums only pipe to tab agree, at 2 to 5.
''' </summary>
Public Enum genmCsvDelimiter
    Unknown 'Not Used or Defined But There Just In Case
    Comma
    Pipe
    Semicolon
    [Space]
    Tab
    Other
    ''' <summary>
    ''' emCD_CommaSurrounded is the only emCD_ member with a value of its own. The other emCD_ names
    ''' alias 1 to 6, and emCD_Custom names Other.
    ''' </summary>
    emCD_CommaSurrounded = 7
    emCD_Comma = Comma
    emCD_pipe = Pipe
    emCD_semicolon = Semicolon
    emCD_Space = Space
    emCD_Tab = Tab
    emCD_Custom = Other
End Enum
Public Enum genmCustomWaitUnit
    ''' <summary>
    ''' Seconds is 0 and therefore the default. Unknown is only present when set on purpose.
    ''' </summary>
    Unknown = -1
    Seconds
    Minutes
    Hours
    ''' <summary>
    ''' cwuUndefined is -1. Each unit also has two further aliases, so Seconds reads 0 under three
    ''' names.
    ''' </summary>
    cwuUndefined = Unknown
    cwuSec = Seconds
    genmWAITUNIT_SECONDS = Seconds
    cwuMin = Minutes
    genmWAITUNIT_MINUTES = Minutes
    cwuHours = Hours
    genmWAITUNIT_HOURS = Hours
End Enum

''' <summary>
''' UNKNOWN is 0 and every key counts up one per line: Enter is 32, F1 36, F12 47, F24 59, PA1 84
''' and Tab 111. [Space] is appended after Yellow at 120 rather than placed among the S names.
''' Inserting a key anywhere shifts every key after it.
''' </summary>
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
    ''' <summary>
    ''' The OLD_ formats count from 1 to 20 in declaration order. For example, OLD_CSV is 16,
    ''' OLD_ODBC 18 and the format after it 19.
    ''' </summary>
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
    ''' <summary>
    ''' AllFiles 100 and AllSupportedFiles 101 form one block. The file kinds start again at 200 and
    ''' run to MySqlFiles at 207.
    ''' </summary>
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
    ''' <summary>
    ''' Unknown is declared late but is explicitly 0, so an unset source type reads Unknown.
    ''' genmDataSourceTypeUnknown and None below read 0 as well.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The explicit numbers from 208 continue straight after MySqlFiles (207), so a file kind added
    ''' after MySqlFiles would take 208 and share it with DBase3Backup. Values 217 and 235 are
    ''' skipped and have no name.
    ''' </summary>
    DBase3Backup = 208
    dstConnectedDirectory = 209
    dstDBASE4 = 210
    dstDBASE5 = 211
    dstDBASEReportTable = 212
    dstExcel40 = 213
    dstExcel50 = 214
    dstExcel90 = 215
    dstExcelReportTable = 216
    dstLocalOrPrinter = 218
    dstText = 219
    dstTextReport = 220
    dstTextReportTable = 221
    EDB_C_ALL_NO_3NDPRTY = 222
    EDB_C_ALL_THIS_YEAR = 223
    EDB_Cases = 224
    EDB_Committals = 225
    EDB_Correspondence = 226
    EDB_IRTPA_Vol1 = 227
    EDB_NoBackup = 228
    EDB_OWL = 229
    EDB_Rights_Vol2 = 230
    EDB_Standard = 231
    fdstVisionExclusive = 232
    genmDataSourceActiveDatabase = 233
    genmDataSourceDatabase = 234
    POLImport = 236
    gintCONNECTION_DBASE = 237
    gintCONNECTION_ODBC_DBASE = 238
    genmDataSourceTypeUnknown = Unknown
    None = Unknown
    ''' <summary>
    ''' Every member from here on is an alias. AccessFiles (200) has twelve further names and
    ''' ExcelFiles (203) ten. Converting such a value to text therefore gives one of those names,
    ''' not necessarily the one that was saved.
    ''' </summary>
    dstParadox3 = OLD_Paradox3
    gintCONNECTION_PARADOX_3X = OLD_Paradox3
    dstParadox4 = OLD_Paradox4
    dstParadox5 = OLD_Paradox5
    dstFoxPro30 = OLD_FoxPro3
    Foxpro = OLD_FoxPro3
    dstLotus1 = OLD_LotusWK1
    dstLotus3 = OLD_LotusWK3
    dstLotus4 = OLD_LotusWK4
    gintCONNECTION_LOTUS_WK4 = OLD_LotusWK4
    dstSDF = OLD_SDF
    dstOdbc = OLD_ODBC
    fdstODBC = OLD_ODBC
    ACCDB = AccessFiles
    Access = AccessFiles
    AccessFiles_200 = AccessFiles
    DATASOURCE_MS_ACCESS_2000_OR_HIGHER = AccessFiles
    dstAccess = AccessFiles
    ''' <summary>
    ''' dstLocalDirectory and genmDataSourceQuery also read 200, so by value they cannot be told
    ''' apart from the 200 file kind.
    ''' </summary>
    dstLocalDirectory = AccessFiles
    eDAOAccess = AccessFiles
    enmDST_MDB = AccessFiles
    fdstAccess = AccessFiles
    genmDataSourceQuery = AccessFiles
    gintCONNECTION_ODBC_MSACCESS = AccessFiles
    MSJetOLEDB = AccessFiles
    CSV = CSVFiles
    Delimited = CSVFiles
    dstCSV = CSVFiles
    genmDataSourceCSV = CSVFiles
    gintCONNECTION_ODBC_TEXT = CSVFiles
    TextFile = CSVFiles
    DATASOURCE_DBF = DBaseFiles
    DBase3 = DBaseFiles
    ''' <summary>
    ''' DBaseFiles_202 and AccessFiles_200 carry numbers in their names, and those numbers match
    ''' their values.
    ''' </summary>
    DBaseFiles_202 = DBaseFiles
    dstDBase = DBaseFiles
    ''' <summary>
    ''' dstDBASE3 reads 202 like the other DBase aliases, while dstDBASE4 and dstDBASE5 are separate
    ''' explicit values, 210 and 211. The digit in a dst name therefore does not predict which block
    ''' it lands in.
    ''' </summary>
    dstDBASE3 = DBaseFiles
    enmDST_DBF = DBaseFiles
    dstExcel = ExcelFiles
    dstExcel30 = ExcelFiles
    dstEXL = ExcelFiles
    Excel = ExcelFiles
    fdstExcel = ExcelFiles
    genmDataSourceXLS = ExcelFiles
    genmDataSourceXLS12 = ExcelFiles
    gintCONNECTION_ODBC_MSEXCEL = ExcelFiles
    gintCONNECTION_SPREADSHEET_MULTIPLE = ExcelFiles
    gintCONNECTION_SPREADSHEET_SINGLE = ExcelFiles
    fixedwidth = FixedWidthFiles
    genmDataSourceFixed = FixedWidthFiles
    defDataSourceType_SQLServer = SQLFiles
    dstMsSqlSvr = SQLFiles
    dstSQLDB = SQLFiles
    enmODBCDataSource = SQLFiles
    gintDataSourceType_SQLServer = SQLFiles
    dstXML = XMLFiles
    defDataSourceType_MySql = MySqlFiles
    enmMySQLDataSource = MySqlFiles
    gintDataSourceType_MySQL = MySqlFiles
End Enum

''' <summary>
''' All four values are explicit, and NoDatabase at 0 is the default.
''' </summary>
Public Enum genmDataViewContent
    NoDatabase = 0
    NewDatabase = 1
    RefreshDatabase = 2
    SetSession = 3
End Enum

''' <summary>
''' OlderThan is 0 and the default. The upper-case aliases pair older with less and newer with
''' greater: LESS_THAN is 0, GREATER_THAN_OR_EQUAL_TO 3 and EQUAL_TO 4.
''' </summary>
Public Enum genmDateOperator
    OlderThan
    OlderThanOrEqualTo
    NewerThan
    NewerThanOrEqualTo
    EqualTo
    LESS_THAN = OlderThan
    LESS_THAN_OR_EQUAL_TO = OlderThanOrEqualTo
    GREATER_THAN = NewerThan
    GREATER_THAN_OR_EQUAL_TO = NewerThanOrEqualTo
    EQUAL_TO = EqualTo
End Enum

''' <summary>
''' Unknown is 0, then FirstWeekday 1 up to [Specified] 5.
''' </summary>
Public Enum genmDayInMonth
    Unknown
    FirstWeekday
    LastWeekday
    FirstWeekendDay
    LastWeekendDay
    [Specified]
End Enum

''' <summary>
''' Unknown is 0. The three website modes are 1 to 3 and the three bot-flow modes 4 to 6 in the same
''' order, so each bot-flow mode is its website counterpart plus 3 (WebsiteLimitReached 2,
''' BotFlowLimitReached 5).
''' </summary>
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
    ''' <summary>
    ''' The units here are Seconds 0, Milliseconds 1 and Minutes 2. genmPingTimeoutUnits has
    ''' Milliseconds 0 and Seconds 2, so a unit number does not carry across the two enums.
    ''' </summary>
    Seconds
    Milliseconds
    Minutes
    Unknown
    delaytimeunitofTimeSeconds = Seconds
    delaytimeunitofTimeMilliseconds = Milliseconds
    delaytimeunitofTimeMinutes = Minutes
End Enum

''' <summary>
''' This enum has the same 0 to 3 layout as genmClearCredentialClearType, and the Delete_ aliases
''' repeat 1, 2 and 3.
''' </summary>
Public Enum genmDeleteCredentialDeleteType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
    Delete_Credentials_list = SpecificCredentials
    Delete_All_Except_listed = AllExceptSpecificCredentials
    Delete_All_credentials = AllCredentials
End Enum

''' <summary>
''' Unknown is 0, AllEmpty 1 and ExactColumn 2. The row enum below uses the same two numbers for
''' AllEmpty and ExactRow.
''' </summary>
Public Enum genmDeleteListColumnPosition
    Unknown
    AllEmpty
    ExactColumn
    enLpEmpty = AllEmpty
    enLpColumnName = ExactColumn
End Enum

Public Enum genmDeleteListRowPosition
    Unknown
    AllEmpty
    ExactRow
    enLpEmpty = AllEmpty
    enLpRowNumber = ExactRow
End Enum

''' <summary>
''' Unknown is 0, SelectListName 1, SpecificListName 2, AllExceptSelected 3 and AllLists 4.
''' Delete_The_listsed_list is a separate value, 5, while the similarly spelt Delete_the_Listed_List
''' is an alias of 2. They are different identifiers and must not be swapped.
''' </summary>
Public Enum genmDeleteListType
    Unknown
    SelectListName
    SpecificListName
    AllExceptSelected
    AllLists
    Delete_The_listsed_list = 5
    Delete_the_Listed_List = SpecificListName
    Delete_All_lists_except_listed_lists = AllExceptSelected
    Delete_All_lists = AllLists
End Enum

''' <summary>
''' The numbering matches the clear type, Unknown 0 to AllVariables 3, plus ExactVariable at 4. The
''' enVs aliases restate all four values, with enVsExistingVariable naming the all-except choice
''' (2).
''' </summary>
Public Enum genmDeleteVariableDeleteType
    Unknown
    SpecificVariables
    AllExceptSpecificVariables
    AllVariables
    ExactVariable
    enVsSelectedVariable = SpecificVariables
    enVsExistingVariable = AllExceptSpecificVariables
    enVsAllVariables = AllVariables
    enVsSpecificVariable = ExactVariable
End Enum

''' <summary>
''' All six values are explicit, starting from Off at 0. The aliases fold into three modes:
''' Disabled, None and DiagnosticsOff read 0, Enabled and DevMode read 1, and Normal and UserMode
''' read 2. Close (3), genmDiagToolsModePopup (4) and recHidden (5) have no aliases.
''' </summary>
Public Enum genmDiagToolsMode
    Off = 0
    FullDiagTools = 1
    StartLogToolsOnly = 2
    Close = 3
    genmDiagToolsModePopup = 4
    recHidden = 5
    DiagnosticsOff = Off
    DiagToolsMode_Off = Off
    Disabled = Off
    genmDiagToolsMode_None = Off
    mdtmNone = Off
    NoDiagTools = Off
    None = Off
    DevMode = FullDiagTools
    DiagToolsMode_AllPreferences = FullDiagTools
    Enabled = FullDiagTools
    DIAG_TOOLS_MODE_Standard = StartLogToolsOnly
    DiagToolsMode_CoreOnly = StartLogToolsOnly
    Normal = StartLogToolsOnly
    UserMode = StartLogToolsOnly
    venmDiagToolsDisplayNormal = StartLogToolsOnly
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

''' <summary>
''' Unknown is 0, File 1 and Variable 2. The Genm_ aliases restate 1 and 2.
''' </summary>
Public Enum genmDownloadHTMLSaveTo
    Unknown
    File
    Variable
    Genm_DownloadHTMLSaveTo_File = File
    Genm_DownloadHTMLSaveTo_Variable = Variable
End Enum

Public Enum genmDriveType
    ''' <summary>
    ''' Values 2 to 6 line up with System.IO.DriveType (Removable, Fixed, Network, CDRom, Ram).
    ''' The values 0 and 1 have no name here.
    ''' </summary>
    Removable = 2
    ''' <summary>
    ''' With Removable set to 2, the rest count on: Fixed 3, Remote 4, CdRom 5 and RamDisk 6.
    ''' </summary>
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
    ''' <summary>
    ''' Unknown at 0 is the default mode. Each hundred-base leaves up to 99 following values, so a
    ''' member added after AdobeReader becomes 102 without touching Emulator at 200.
    ''' </summary>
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

    ''' <summary>
    ''' None is 1, a real target distinct from Unknown (0). An unset target reads Unknown, not None.
    ''' </summary>
    None = 1

    ''' <summary>
    ''' The order here is Hllapi_Screen 200, Hllapi_CurrentPosition 201 and Hllapi_ExactPosition
    ''' 202. genmEmulatorAddressType lists ExactPosition, CurrentPosition and Screen as 1, 2 and 3,
    ''' the reverse order, so subtracting 200 does not map these onto it.
    ''' </summary>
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

    ''' <summary>
    ''' Each later block holds two or three targets counted from its base. For example,
    ''' WebTable_HighlightedTarget is 402 and PDF_PDFDocument is 502.
    ''' </summary>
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
    ''' <summary>
    ''' Toolbar_ToolbarButton is given 1001 explicitly, the value it would have taken anyway after
    ''' Toolbar_Toolbar.
    ''' </summary>
    Toolbar_ToolbarButton = 1001
End Enum
''' <summary>
''' Unknown is 0, FirstColumn 1, LastColumn 2, LeftOfCopiedColumn 3, RightOfCopiedColumn 4 and
''' ExactPosition 5. The long aliases call left and right BeforeSelected and AfterSelected.
''' </summary>
Public Enum genmDuplicateListColumnColumnPosition
    Unknown

    FirstColumn
    LastColumn
    LeftOfCopiedColumn
    RightOfCopiedColumn
    ExactPosition
    genmDuplicateListColumnColumnPositionFirst = FirstColumn
    genmDuplicateListColumnColumnPositionLast = LastColumn
    genmDuplicateListColumnColumnPositionBeforeSelected = LeftOfCopiedColumn
    genmDuplicateListColumnColumnPositionAfterSelected = RightOfCopiedColumn
    genmDuplicateListColumnColumnPositionAtPosition = ExactPosition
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

''' <summary>
''' This enum has the same five values as the caption validation, Ignore 0 to TrailingCharMatch 4.
''' The class-name, ID, name, URL and caption enums agree number for number, and only the frame-name
''' enum goes past 4.
''' </summary>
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

''' <summary>
''' Unknown is 0, SendAndReceive 1, SendOnly 2 and ReceiveOnly 3. Each purpose has three aliases, so
''' SendReceive, Send and Receive read 1, 2 and 3.
''' </summary>
Public Enum genmEmailAccountPurpose
    Unknown
    SendAndReceive
    SendOnly
    ReceiveOnly
    defEmailAccountPurpose_SendReceive = SendAndReceive
    ENUM_EMAILACCOUNT_PURPOSE_ALL = SendAndReceive
    SendReceive = SendAndReceive
    defEmailAccountPurpose_SendOnly = SendOnly
    ENUM_EMAILACCOUNT_PURPOSE_SEND = SendOnly
    Send = SendOnly
    defEmailAccountPurpose_ReceiveOnly = ReceiveOnly
    ENUM_EMAILACCOUNT_PURPOSE_RECEIVE = ReceiveOnly
    Receive = ReceiveOnly
End Enum

''' <summary>
''' PlainText is 0 and therefore the default format. HTML is 1.
''' </summary>
Public Enum genmEmailActionFormat
    PlainText
    HTML
    EMAILFORMAT_TEXT = PlainText
End Enum

''' <summary>
''' Normal is 0 here, with HighImportance 1 and LowImportance 2. genmGetEmail_PriorityType numbers
''' them High 0, Low 1 and Normal 2, so a priority cannot be carried between the two by its number.
''' </summary>
Public Enum genmEmailActionPriority
    Normal
    HighImportance
    LowImportance
    EMAILPRIORITY_NOPRIORITY = Normal
End Enum

''' <summary>
''' Unknown is 0, SendToRecycleBin 1 and Permanent 2, so a permanent delete is never what an unset
''' value means.
''' </summary>
Public Enum genmEmailDeleteType
    Unknown
    SendToRecycleBin
    Permanent
End Enum

''' <summary>
''' Unknown is 0, AllEmail 1 and CurrentEmail 2.
''' </summary>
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
    ''' <summary>
    ''' The two EMUL_COORDINATES members are given 2 and 3 explicitly, the values they would take
    ''' anyway after PresentationSpace (1).
    ''' </summary>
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

''' <summary>
''' Unknown is 0, then the three positions are 1 to 3. The ce aliases restate them.
''' </summary>
Public Enum genmEmulatorAddressType
    Unknown 'Not Used or Defined But There Just In Case
    ExactPosition
    CurrentPosition
    Screen
    ceEmulatorAddressRowCol = ExactPosition
    ceEmulatorAddressCursorPosition = CurrentPosition
    ceEmulatorAddressScreen = Screen
End Enum

''' <summary>
''' All ten values are explicit, and Success at 0 is what an unset condition reads. The aliases fold
''' several names into UserBreak (1), UserPause (2) and AbortFromCloseMeAction (3).
''' </summary>
Public Enum genmAbortCondition
    Success = 0
    UserBreak = 1
    UserPause = 2
    AbortFromCloseMeAction = 3
    AbortFromRenewedErrorDuringCleanupOfError = 4
    RestartEngine = 5
    genmAbortConditionNoTargetSleep = 6
    genmAbortCondition_Logoff = 7
    genmAbortCondition_RestartWorkstation = 8
    genmAbortCondition_ShutdownWorkstation = 9
    gabtnActionError_Abort = UserBreak
    girtnScriptAborted_UserInteraction = UserBreak
    ScriptAbort = UserBreak
    AbortFromPauseButton = UserPause
    PauseFailureForManualRunMode = UserPause
    genmAbortCondition_CloseApp = AbortFromCloseMeAction
End Enum

''' <summary>
''' eLanguage is 0, eExperienceLevel 1 and eTheme 2. Each has one longer alias, and ThemesMenu names
''' 2.
''' </summary>
Public Enum genmAccountPanelMenuType
    eLanguage = 0
    eExperienceLevel = 1
    eTheme = 2
    genmAccountPanelMenuType_Language = eLanguage
    genmAccountPanelMenuType_ExperienceLevel = eExperienceLevel
    ThemesMenu = eTheme
End Enum

''' <summary>
''' Compared with an action's ActionType, like genmActionType, genmActionTypes, CommandType and the others; each takes its own block of numbers, so two kinds of action never share one; the same kind shares it (CommandType.cmdComment is ceActionComment).
''' </summary>
Public Enum genmAction
    ''' <summary>
    ''' None is 0 and every number below is explicit, so line order does not matter. Values 103 to
    ''' 109 are skipped between actLoop (102) and actIf (110) and have no name.
    ''' </summary>
    None = 0
    ceActionComment = 101
    actLoop = 102
    actIf = 110
    actEnd_Of_If = 111
    genmActionUnLockWorkstation = 112
    genmActionSUBCOMM_MOUSE_SEQ = 113
    actBreak_Loop_Certain = 114
    actCallTask = 115
    actElse = 116
    actEnd_Loop = 117
    actionPRINT_REPORT_ACTIVITY_LOG = 118
    actionPRINT_REPORT_LATEST_RESULT = 119
    actionPRINT_REPORT_PARAMETERS = 120
    actMouseMove = 121
    actMousePress = 122
    actMouseRelease = 123
    ceActionExcelAddSheet = 124
    genmActionBEGIN_WHILE = 125
    genmActionBeginForEach = 126
    genmActionCloseApp = 127
    genmActionEndForEach = 128
    genmActionEndWhile = 129
    genmActionLogoff = 130
    genmActionMute = 131
    genmActionReboot = 132
    genmActionShutdown = 133
    genmActionToggleMuteUnmute = 134
    genmActionUnmute = 135
    TEXTMESSAGE = 136
    TOGGLEVARIABLE = 137
    ' 801 to 915 are numbers chosen here, not taken from the first commit.
    ' Named after the targets' Execute_ members; a type the target code checks by another action-type enum keeps that number.
    Box = 801
    CSharp = 802
    Calculate = 803
    ClearAfterTask = 804
    ClearBeforeTask = 805
    ClearClipboard = 806
    ClearCredential = 807
    ClearDataFile = 808
    ClearErrorTask = 809
    ClearField = 810
    ClearList = 811
    ClearListColumn = 812
    ClearListRow = 813
    ClearTransactionLog = 814
    ClearVariable = 815
    CloseCDTray = 816
    CloseData = 817
    CreateList = 818
    CreateListColumn = 819
    CreateListRow = 820
    CreateShorcut = 821
    CredentialPrompt = 822
    DDECommand = 823
    DecreaseField = 824
    DecreaseVariable = 825
    Delay = 826
    DeleteList = 827
    DeleteListColumn = 828
    DeleteListRow = 829
    DeleteVariable = 830
    DiagnosticLine = 831
    DisableService = 832
    DownloadHTML = 833
    DriveExists = 834
    DuplicateListColumn = 835
    EmptyFolder = 836
    EmptyRecycleBin = 837
    EnableService = 838
    ExecuteSQL = 839
    FormatListColumn = 840
    Formula = 841
    GetProcesses = 842
    GetServices = 843
    GoToRecord = 844
    Hibernate = 845
    IncreaseField = 846
    IncreaseVariable = 847
    JScriptNET = 848
    Lock = 849
    MapDrive = 850
    MoveListColumn = 851
    MoveListRow = 852
    OpenCDTray = 853
    OpenData = 854
    OpenList = 855
    PauseService = 856
    Ping = 857
    ProcessExists = 858
    Prompt = 859
    QueryList = 860
    REST = 861
    RefreshLink = 862
    RegularExpression = 863
    RemoveListDuplicates = 864
    RenameListColumn = 865
    RestartService = 866
    ResumeService = 867
    ReverseList = 868
    RunWorkflow = 869
    SOAP = 870
    SaveBotflow = 871
    SaveList = 872
    SaveReport = 873
    ServiceExists = 874
    SetClipboard = 875
    SetField = 876
    SetListValue = 877
    SetMode = 878
    SetResolution = 879
    SetSpeed = 880
    SetVariable = 881
    ShowDesktop = 882
    ShowMessage = 883
    ShuffleList = 884
    Sleep = 885
    SortList = 886
    Sound = 887
    StartProcess = 888
    StartService = 889
    StopProcess = 890
    StopService = 891
    StoredProcedure = 892
    ToggleAfterTask = 893
    ToggleBeforeTask = 894
    ToggleRecord = 895
    TurnOffAfterTask = 896
    TurnOffBeforeTask = 897
    TurnOffRecord = 898
    TurnOnAfterTask = 899
    TurnOnBeforeTask = 900
    TurnOnRecord = 901
    UnmapDrive = 902
    Unzip = 903
    VBNET = 904
    VBScript = 905
    Voice = 906
    Volume = 907
    WaitForClipboard = 908
    WaitForDrive = 909
    WaitForPing = 910
    WaitForProcess = 911
    WaitForService = 912
    WriteLog = 913
    Zip = 914
    ''' <summary>
    ''' CollectGarbage closes the 801 block at 915, the highest value in this enum. A new action at
    ''' 916 stays clear of every existing value.
    ''' </summary>
    CollectGarbage = 915
    ''' <summary>
    ''' From here, members take their numbers from other enums. CreateVariable to DuplicateList are
    ''' 200 to 207, RenameVariable to GetListInfo are 300 to 302, VariableExists is 400,
    ''' ListColumnExists to MergeLists are 500 to 502, DeleteCredential is 600, and ConvertField and
    ''' ConvertVariable are 700 and 701. Changing a number in any of those enums changes it here
    ''' too.
    ''' </summary>
    CreateVariable = genmActionType.aCREATEVARIABLE
    CredentialExists = genmActionType.aCREDENTIALEXISTS
    CreateCredential = genmActionType.CREATECREDENTIAL
    SetCredential = genmActionType.emTG_Target_SetCredential
    SubtractList = genmActionType.genmActionSubtractList
    RenameList = genmActionType.genmActionTypeRenameList
    DOSCommand = genmActionType.mintActionType_DOSCommand
    DuplicateList = genmActionType.mintActionType_DuplicateList
    RenameVariable = genmActionTypes.gintACTION_RENAMEVARIABLE
    DuplicateVariable = genmActionTypes.SOPExecDuplicateVariable
    GetListInfo = genmActionTypes.SOPListInfo
    VariableExists = genmActions.atVariableExists
    ListColumnExists = genmClickActionType.ListColumnExists
    ListExists = genmClickActionType.ListExists
    MergeLists = genmClickActionType.ListMergeLists
    DeleteCredential = genmPlayListItemType.Action_DeleteCredential
    ConvertField = genmActionDataType.genmActionConvertField
    ConvertVariable = genmActionDataType.genmActionConvertVariable
    ''' <summary>
    ''' The last five are aliases inside this enum: genmActionLoop is 102, genmActionBEGIN_IF 110,
    ''' genmActionEndIF 111, WorkstationUnlock 112 and enmActionMouseSequence 113.
    ''' </summary>
    genmActionLoop = actLoop
    genmActionBEGIN_IF = actIf
    genmActionEndIF = actEnd_Of_If
    WorkstationUnlock = genmActionUnLockWorkstation
    enmActionMouseSequence = genmActionSUBCOMM_MOUSE_SEQ
End Enum

''' <summary>
''' Every value is explicit, and genmActionColors_Black at 0 is the default. The names run
''' alphabetically to Yellow at 27, so a new colour needs its own number, 28 being the next free
''' one.
''' </summary>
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

''' <summary>
''' genmAction reads these two values for ConvertField (700) and ConvertVariable (701).
''' </summary>
Public Enum genmActionDataType
    genmActionConvertField = 700
    genmActionConvertVariable = 701
End Enum

''' <summary>
''' Values are explicit from 0 to 5, and Box_DisplayTime at 0 is the default.
''' </summary>
Public Enum genmActionDefPropertyConst
    Box_DisplayTime = 0
    Box_DisplayTimeType = 1
    BoxColor = 2
    BoxThickness = 3
    BoxTransparency = 4
    FileTemplateNames = 5
End Enum

''' <summary>
''' The distinct values run from 0 to 20, and enmActionError_Unknown at 0 is the default. Every
''' later member is an alias: AEGeneralError (1) alone gathers sixteen further names, so most
''' general-failure spellings compare equal.
''' </summary>
Public Enum genmActionErrorType
    enmActionError_Unknown = 0
    AEGeneralError = 1
    genmActionErrorTypeVariableNotFound = 2
    FieldNotFound = 3
    AENoRecordLoaded = 4
    genmActionErrorTypeInvalidParameter = 5
    genmActionErrorTypeListNotFound = 6
    ActionTargetErr = 7
    ScriptRuntimeErr = 8
    gintActionErrorType_Warning = 9
    LogAndStop = 10
    aetFlagErrorOccurred = 11
    iGRPSvcNotFound = 12
    iGRPSvcStartErrors = 13
    ERR_PATH_TOO_LONG = 14
    genmActionErrorTypeClient = 15
    genmActionErrorFoxActionSpecificError = 16
    ACTIONERROR_NOTDEFINED = 17
    aetAppBrowserError = 18
    aetAppWindowNotVisibleError = 19
    aetBrowserObjectRecognitionError = 20
    emACT_UnknownSubError = enmActionError_Unknown
    ActionFailure = AEGeneralError
    aetError = AEGeneralError
    emACT_OtherError = AEGeneralError
    enGeErrorCodeError = AEGeneralError
    ErrActionFailed = AEGeneralError
    ERROR_ACTION = AEGeneralError
    ferrError = AEGeneralError
    general_failure = AEGeneralError
    genmActionError = AEGeneralError
    genmActionErrorFoxActionFailed = AEGeneralError
    genmActionErrorType_General = AEGeneralError
    genmActionErrorType_SystemError = AEGeneralError
    genmCodingError = AEGeneralError
    genmErrorFailed = AEGeneralError
    gintERROR_INTERNAL = AEGeneralError
    mintErrorWarning_GeneralError = AEGeneralError
    ActionError_VarNotFound = genmActionErrorTypeVariableNotFound
    AEVariableNotDefined = genmActionErrorTypeVariableNotFound
    atErr_VariableDoesNotExist = genmActionErrorTypeVariableNotFound
    aVariableError = genmActionErrorTypeVariableNotFound
    aVariableNotFound = genmActionErrorTypeVariableNotFound
    emACT_VariableDoesNotExist = genmActionErrorTypeVariableNotFound
    genmActionErrorType_VariableNameNotFound = genmActionErrorTypeVariableNotFound
    genmActionErrorTypeVariableDoesNotExist = genmActionErrorTypeVariableNotFound
    InvalidVariable = genmActionErrorTypeVariableNotFound
    mintErrorWarning_VariableNotFound = genmActionErrorTypeVariableNotFound
    variable_notfound = genmActionErrorTypeVariableNotFound
    VariableNotFound = genmActionErrorTypeVariableNotFound
    AEFieldNameNotFound = FieldNotFound
    aFieldError = FieldNotFound
    emACT_FieldDoesNotExist = FieldNotFound
    field_notfound = FieldNotFound
    genmActionErrorTypeFieldDoesNotExist = FieldNotFound
    InvalidField = FieldNotFound
    mintErrorWarning_FieldNotFound = FieldNotFound
    emACT_NothingRecord = AENoRecordLoaded
    field_dataenvrecnotset = AENoRecordLoaded
    NoDatabase = AENoRecordLoaded
    RecordNothing = AENoRecordLoaded
    ActionError_BadValue = genmActionErrorTypeInvalidParameter
    ActionError_Invalid = genmActionErrorTypeInvalidParameter
    enGeErrorValidation = genmActionErrorTypeInvalidParameter
    enmActionErrorTypeTargetValueError = genmActionErrorTypeInvalidParameter
    ERROR_INVALID_VALUE = genmActionErrorTypeInvalidParameter
    genmActionErrorDataError = genmActionErrorTypeInvalidParameter
    genmActionErrorFormattingError = genmActionErrorTypeInvalidParameter
    genmAET_InvalidParameter = genmActionErrorTypeInvalidParameter
    genmErrorBadParam = genmActionErrorTypeInvalidParameter
    InvalidArgument = genmActionErrorTypeInvalidParameter
    genmActionErrorTypeNoListError = genmActionErrorTypeListNotFound
    list_failure = genmActionErrorTypeListNotFound
    ACTIONERROR_NOTARGET = ActionTargetErr
    aetAppObjectNotFoundError = ActionTargetErr
    ExpectedObjNotFoundErr = ActionTargetErr
    genmActionErrorTypeObjectNotFound = ActionTargetErr
    genmAET_NotFound = ActionTargetErr
    mintErrorWarning_DOMTargetEmpty = ActionTargetErr
    Action_Execution_Initializaiton = ScriptRuntimeErr
    atErr_AppError = ScriptRuntimeErr
    FailScript = ScriptRuntimeErr
    genmActionErrorTypeExecution = ScriptRuntimeErr
    genmActionErrorTypeRunTime = ScriptRuntimeErr
    mintErrorWarning_ExecutionError = ScriptRuntimeErr
    ''' <summary>
    ''' Four names alias the warning value 9, among them LogAndContinue. aetFlagUserTerminated
    ''' instead aliases LogAndStop (10).
    ''' </summary>
    aetFlagWarningOccurred = gintActionErrorType_Warning
    ErrAlert = gintActionErrorType_Warning
    gintActionErrorDialogNoCancel = gintActionErrorType_Warning
    LogAndContinue = gintActionErrorType_Warning
    aetFlagUserTerminated = LogAndStop
    enmActionErrorTypeRuleDefinedError = genmActionErrorFoxActionSpecificError
End Enum

''' <summary>
''' genmAction.VariableExists reads this 400.
''' </summary>
Public Enum genmActions
    atVariableExists = 400
End Enum

''' <summary>
''' Values 200 to 207 in declaration order; each is read by one genmAction member.
''' </summary>
Public Enum genmActionType
    aCREATEVARIABLE = 200
    aCREDENTIALEXISTS = 201
    CREATECREDENTIAL = 202
    emTG_Target_SetCredential = 203
    genmActionSubtractList = 204
    genmActionTypeRenameList = 205
    mintActionType_DOSCommand = 206
    mintActionType_DuplicateList = 207
End Enum

''' <summary>
''' Values 300 to 302, read by genmAction's RenameVariable, DuplicateVariable and GetListInfo.
''' </summary>
Public Enum genmActionTypes
    gintACTION_RENAMEVARIABLE = 300
    SOPExecDuplicateVariable = 301
    SOPListInfo = 302
End Enum

''' <summary>
''' Values 500 to 502, read by genmAction's ListColumnExists, ListExists and MergeLists.
''' </summary>
Public Enum genmClickActionType
    ListColumnExists = 500
    ListExists = 501
    ListMergeLists = 502
End Enum

''' <summary>
''' A single member, None at 0; any other number is unnamed here.
''' </summary>
Public Enum genmCulture
    None = 0
End Enum

''' <summary>
''' gintTypeCharacter at 0 is the default type and gintTypeNumeric is 1.
''' </summary>
Public Enum genmDAO_Type
    gintTypeCharacter = 0
    gintTypeNumeric = 1
End Enum

''' <summary>
''' [Boolean] and [Char] are bracketed because they are Visual Basic type keywords. Boolean at 0 is
''' the default.
''' </summary>
Public Enum genmDatabaseFieldType
    [Boolean] = 0
    [Char] = 1
End Enum

''' <summary>
''' DAO DataTypeEnum numbers, which the data engine's FieldType answers.
''' </summary>
Public Enum genmDbDataTypes
    ''' <summary>
    ''' Unknown is -1 and Null is 0, so a zero-initialised value reads genmDbDataTypeNull, not
    ''' Unknown. Values 2 and 9 to 14 have no name. genmFieldTypeDAO calls 6 emDT_DAO_Sing and puts
    ''' its Float at 21, so the two enums name 6 differently.
    ''' </summary>
    genmDbDataTypeUnknown = -1
    genmDbDataTypeNull = 0
    genmDbDataTypeBool = 1
    genmDbDataTypeInt = 3
    genmDbDataTypeLong = 4
    genmDbDataTypeCurrency = 5
    genmDbDataTypeFloat = 6
    genmDbDataTypeDouble = 7
    genmDbDataTypeDate = 8
    genmDbDataTypeID = 15
    genmDbDataTypeSignedLong = 16
End Enum

''' <summary>
''' Edition_Enterprise is the only member, at 1. Value 0 has no name, so an unset edition matches
''' nothing here.
''' </summary>
Public Enum genmEditionID
    Edition_Enterprise = 1
End Enum

''' <summary>
''' Values are explicit from 0 to 22 and follow the alphabetical order of the names, so the first
''' member is the default type. A new emulator needs 23 or above.
''' </summary>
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

''' <summary>
''' Automatic is 0 and therefore the default startup type. Manual is 1.
''' </summary>
Public Enum genmEnableServiceStartupType
    Automatic = 0
    Manual = 1
End Enum

Public Enum genmEventHandlerProperty
    NotSet = 0
End Enum

Public Enum genmExcelAddressType
    ceExcelAddressNone = 0
    ceExcelAddressCell = 1
    ceExcelAddressCurrent = 2
    ceExcelAddressNamedRange = 3
    ceExcelAddressRange = 4
End Enum

''' <summary>
''' glngSUCCESS_CONTINUE is 0, so an unset return reads as success. glngERROR is -1.
''' </summary>
Public Enum genmExecuteReturn
    glngERROR = -1
    glngSUCCESS_CONTINUE = 0
End Enum

''' <summary>
''' This and the other eight ExpBuilderShow enums below each have only Unknown at 0. Any other
''' number is undefined in them.
''' </summary>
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

''' <summary>
''' Values are explicit from 0 to 7, and NotSet at 0 is the default, aliased by NotDefined and
''' UNKNOWN. genmExperienceLevel_OLD numbers Beginner 0 and Intermediate 1, one below their values
''' here (1 and 2), so moving a level between the two enums needs a shift of one.
''' </summary>
Public Enum genmExperienceLevel
    NotSet = 0
    Beginner = 1
    Intermediate = 2
    Advanced = 3
    genmExperienceLevelAdministrator = 4
    Inactive = 5
    Michelangelo = 6
    Raffaello = 7
    NotDefined = NotSet
    UNKNOWN = NotSet
    ''' <summary>
    ''' The ExpLev_A1 to A3 aliases map in order onto 1, 2 and 3.
    ''' </summary>
    enmMgrBasic = Beginner
    ExpLev_A1_Initiate = Beginner
    Inexperienced = Beginner
    ExpLev_A2_HighPotential = Intermediate
    Expert = Advanced
    ExpLev_A3_FoxMaster = Advanced
    Pro = Advanced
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

''' <summary>
''' Unattended at 1 is the only member; 0 is unnamed.
''' </summary>
Public Enum genmFeatureBotLicenseType
    Unattended = 1
End Enum

''' <summary>
''' Values are explicit from 0 to 27, and NoFeature at 0 is the default, aliased by
''' NoFeature_Undefined. TRIGGERS_FT_FSO aliases File_Triggers (1) and is separate from TRIGGERS_FT
''' at 27. FT_HISTORY_PANEL and FT_SCHEDULE_PANEL are 16 and 17 here but 5010 and 5003 in
''' genmBlockableFeatures.
''' </summary>
Public Enum genmFeatureID
    NoFeature = 0
    File_Triggers = 1
    BotflowCooldown = 2
    BotLicense = 3
    BrowserDeclaredWebsiteLimit = 4
    BrowserDeclaredWebsiteLimitType = 5
    BrowserLocalFileHandling = 6
    BrowserWebsiteTargeting = 7
    c_ManagerHistory_AllowHistoryLogging = 8
    enmAllowOfflineLicensing = 9
    enmFB_CreateRuleProcess = 10
    enmFT_ER_F_DOCS_PERMIT_TO_REVIEW_DOCS_AND_DATA_FT_ER_R_REVIEW_DOCS_AND_INDEXING_DATA = 11
    enmFT_ES_F_ALLOW_SCHEDULING_TODO_ITEM_DELETION_FOX_OCR_PERMIT_TO_DELETE_TODO_LIST_ITEM_FOR_FOX_OCR = 12
    enmFTX_SERVER_PERMIT_TO_RUN = 13
    Feature_FoxtrotManager = 14
    Feature_FoxtrotManager_MaxNbrQueueItems = 15
    FT_HISTORY_PANEL = 16
    FT_SCHEDULE_PANEL = 17
    genmFeatureID_SystemServices = 18
    genmFtIDLimitEncoderSpeed = 19
    GetBrowserHandle = 20
    Idle_Triggers = 21
    Language_US_English = 22
    LicensingModel = 23
    MaxBotProjectVersion = 24
    meBotflows = 25
    SoftwareUpdates = 26
    TRIGGERS_FT = 27
    NoFeature_Undefined = NoFeature
    TRIGGERS_FT_FSO = File_Triggers
End Enum

''' <summary>
''' Standard is 0 and therefore the default model. Values 1 to 3 follow explicitly.
''' </summary>
Public Enum genmFeatureLicensingModel
    Standard = 0
    Professional = 1
    Trail = 2
    meBotflow = 3
End Enum

''' <summary>
''' None at 0 is the default limit. genmFeatureLimitInfinite is an alias of Unlimited (2), not of
''' Unlimited_NoDownload (3).
''' </summary>
Public Enum genmFeatureLimit
    None = 0
    Limited = 1
    Unlimited = 2
    Unlimited_NoDownload = 3
    genmFeatureLimitInfinite = Unlimited
End Enum

''' <summary>
''' Not permitted is 0 and therefore the default, and Allowed is 1. Value 2 means a custom setting
''' here but a warning level in genmFeaturePermissionType2, so only 0 and 1 mean the same in both
''' enums.
''' </summary>
Public Enum genmFeaturePermissionType1
    enmFeatureNotPermitted = 0
    Allowed = 1
    enmFeatureCustomSettingPermitted = 2
    No = enmFeatureNotPermitted
    Red_stop_Permimission = enmFeatureNotPermitted
    genmFeaturePermissionType1_Allowed = Allowed
    Yes = Allowed
End Enum

''' <summary>
''' Disallowed at 0 is the default and gathers six aliases, including Blocked and NO. TimeLimited is
''' 3, a value genmFeaturePermissionType1 does not have.
''' </summary>
Public Enum genmFeaturePermissionType2
    Disallowed = 0
    eFeaturePermissionType_Allow = 1
    Red_Warning_OK_Permimission = 2
    TimeLimited = 3
    Activation_Not_Permitted = Disallowed
    Blocked = Disallowed
    BlockUsage = Disallowed
    FeatureDisabled = Disallowed
    NO = Disallowed
    Red_Stop_Permimission = Disallowed
End Enum

Public Enum genmFeaturePermissionType3
    genmFeaturePermissionType3No = 0
End Enum

''' <summary>
''' DAO DataTypeEnum numbers, which the data engine's FieldType answers.
''' </summary>
Public Enum genmFieldTypeDAO
    ''' <summary>
    ''' The lowest value is 1, so an unset field type (0) matches no member here. Values 2, 5, 8, 9
    ''' and 11 to 18 are unnamed.
    ''' </summary>
    emDT_DAO_Boolean = 1
    emDT_DAO_Int = 3
    emDT_DAO_Long = 4
    emDT_DAO_Sing = 6
    emDT_DAO_Doub = 7
    emDT_DAO_Text = 10
    emDT_DAO_Numeric = 19
    emDT_DAO_Decimal = 20
    emDT_DAO_Float = 21
End Enum

Public Enum genmFormatListColumnColumn
    genstrColumn = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 6 in alphabetical order of the names, so genAppend at 0 is the
''' default method.
''' </summary>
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

''' <summary>
''' Values are explicit from 0 to 6, and zzmFormNone at 0 is the default. Every later name aliases
''' Add (1) or Edit (2). Modify reads 2 and is separate from Modify_Declared (3) and
''' Modify_Published (4).
''' </summary>
Public Enum genmFormMode
    zzmFormNone = 0
    Add = 1
    Edit = 2
    Modify_Declared = 3
    Modify_Published = 4
    genmFormMode_Activation = 5
    genmFormMode_View = 6
    Creation = Add
    ENUM_FORMMODE_ADD = Add
    genmFormMode_Add = Add
    genmFormMode_Create = Add
    genmFormModeAdd = Add
    menmFormMode_Text_Add = Add
    ''' <summary>
    ''' _Edit begins with an underscore, which Visual Basic accepts because a letter follows. It is
    ''' another name for 2.
    ''' </summary>
    _Edit = Edit
    ccEditMode = Edit
    EditMode = Edit
    FORMMODE_EDIT = Edit
    genmFormMode_Edit = Edit
    menmFormMode_Text_Edit = Edit
    modeEdit = Edit
    Modify = Edit
    zzmEditMode = Edit
End Enum

Public Enum genmFormModeOwner
    Foxtrot = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 8 in alphabetical order, and AddNewBotProject at 0 is the default.
''' </summary>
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

''' <summary>
''' Values are explicit from 0 to 11, and ftdUndefined at 0 is the default. ftdNumeric is a second
''' name for ftdNumber (3). genmVariableDataType numbers text 0, number 1 and boolean 2, so types
''' cannot be carried between the two enums by number.
''' </summary>
Public Enum genmFTDataTypes
    ftdUndefined = 0
    ftdText = 1
    ftdMemo = 2
    ftdNumber = 3
    ftdInteger = 4
    ftdLong = 5
    ftdDouble = 6
    ftdDecimal = 7
    ftdCurrency = 8
    ftdDate = 9
    ftdBoolean = 10
    ftdGUID = 11
    ftdNumeric = ftdNumber
End Enum

''' <summary>
''' Preference IDs. Members named with a number keep it; the engine also casts 12304 and 12325.
''' </summary>
Public Enum genmFTO
    ''' <summary>
    ''' The IDs run consecutively from 1500 to 1510. Values 1511 to 1527 and the gaps between the
    ''' three later IDs are unnamed. The aliases only rename these, so ExperienceLevel,
    ''' AdminSkillLevel and UserExperienceLevel all read 1500.
    ''' </summary>
    System_ExperienceLevel = 1500
    System_ExperienceLevel_OLD = 1501
    LanguageEnum = 1502
    General_App_Theme = 1503
    genmFTOStayOnTopPreference = 1504
    defPref_FH_RUNNING_AUTOARCH = 1505
    defPref_FH_RUNNING_AUTOARCHTIMER = 1506
    defPref_FH_RUNNING_AUTOARCHTIMERUNIT = 1507
    FilterBuiltInTokens = 1508
    QueueDetails = 1509
    ftoDefaultDirectoryForDatabases = 1510
    genmFTO_1528_ShowFutureFeatures = 1528
    genmFTO_1532_TestLanguageEngine = 1532
    genmFTO_1534_TestLanguageNumbered = 1534
    AdminSkillLevel = System_ExperienceLevel
    ExperienceLevel = System_ExperienceLevel
    UserExperienceLevel = System_ExperienceLevel
    eMRUCurrentLanguage = LanguageEnum
    genmFTOUserProfile__General_Theme = General_App_Theme
    SelectedTheme = General_App_Theme
    genmFTOUserProfile__General_Archive_Queue_Items = defPref_FH_RUNNING_AUTOARCH
    genmFTOUserProfile__General_Archive_Queue_Interval_Number = defPref_FH_RUNNING_AUTOARCHTIMER
    genmFTOUserProfile__General_Archive_Queue_Interval_Time_Unit = defPref_FH_RUNNING_AUTOARCHTIMERUNIT
    System_FutureFeatures = genmFTO_1528_ShowFutureFeatures
    System_TestLanguageEngine = genmFTO_1532_TestLanguageEngine
    System_TestLanguageEngine_Numbered = genmFTO_1534_TestLanguageNumbered
End Enum

''' <summary>
''' Values are explicit from 0 to 11 in alphabetical order. The first,
''' AttachmentExtensionDoesNotEqual, is therefore what an unset operator reads.
''' </summary>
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

''' <summary>
''' Values are explicit from 0 to 7 in alphabetical order, and DoesNotEndWith at 0 is what an unset
''' operator reads.
''' </summary>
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

''' <summary>
''' High is 0 and therefore the default here, whereas 0 is Normal in genmEmailActionPriority.
''' </summary>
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

''' <summary>
''' First at 0 is the default. Previous is 1, Nxt 2, Last 3 and Record 4.
''' </summary>
Public Enum genmGoToRecRecord
    First = 0
    Previous = 1
    Nxt = 2
    Last = 3
    Record = 4
End Enum

Public Enum genmHistoryEventCategory
    Unknown = 0
End Enum

''' <summary>
''' Values 1 to 12 are consecutive. Members that carry a number in their name use exactly that
''' number (2029, 4002, 5003), and Agent_Start_Time is 2030 beside them. The last alias renames 1.
''' </summary>
Public Enum genmHistoryEventID
    GENM_HISTORYEVENTID_SESSIONSTART = 1
    eCloseDatabase = 2
    gintHistTXTDatabaseOpen = 3
    genmHistoryEventID_FTXSessionRecordNotFound = 4
    genmHistoryEventID_NoLoginOrNoValidUser = 5
    MaxUserCountReached = 6
    PPOpenFileFail = 7
    DllNotTested = 8
    WACLicenseRequestFailedBotLicensesExhaustedControllerPC = 9
    hevtEnterpriseHistoryPurged = 10
    hevtEnterpriseHistoryPartiallyPurged = 11
    meBotflowRemoved = 12
    HistoryEventID_2029_ForceUnConnectionOfWebsite = 2029
    Agent_Start_Time = 2030
    HistoryEventID_4002_UserSignedOut = 4002
    HistoryEventID_5003_AppClosed = 5003
    heFoxtrotSessionStarted = GENM_HISTORYEVENTID_SESSIONSTART
End Enum

Public Enum genmHistoryEventType
    Unknown = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 3, and EHLLAPI_EHLLAPI at 0 is the default.
''' </summary>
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

''' <summary>
''' OnClick at 0 is the default event, and 1 to 3 follow in alphabetical order.
''' </summary>
Public Enum genmHTMLEventType
    OnClick = 0
    OnMouseMove = 1
    OnMouseOver = 2
    OnMouseUp = 3
End Enum

''' <summary>
''' Values are explicit from 0 to 3. The ClientRequest_ members come first and the ServerRequest_
''' member is last, at 3.
''' </summary>
Public Enum genmHubTransactionEventType
    ClientRequest_PauseClient = 0
    ClientRequest_ResumeClient = 1
    ClientRequest_StartClient = 2
    ServerRequest_GetBotRefIDByComputerName = 3
End Enum

''' <summary>
''' SECONDS at 0 is the default unit. Only seconds and minutes have CTITT_ aliases; hours has none.
''' </summary>
Public Enum genmIdleTriggerTimeType
    SECONDS = 0
    MINUTES = 1
    HOURS = 2
    CTITT_Seconds = SECONDS
    CTITT_Minutes = MINUTES
End Enum

Public Enum genmIPAddressTypes
    genmIPAddressType_LocalNetwork = 0
End Enum

''' <summary>
''' VersionChkQuerySuccessful_VersionNotAllowed is 0, so an unset result compares as not allowed.
''' Allowed is 1 and enmResultVersionTooNew is 2. enmResultVersionNotSupported and VersionNotAllowed
''' both alias 0.
''' </summary>
Public Enum genmIsSoftwareVersionAllowed_Result
    VersionChkQuerySuccessful_VersionNotAllowed = 0
    VersionChkQuerySuccessful_VersionAllowed = 1
    enmResultVersionTooNew = 2
    enmResultVersionNotSupported = VersionChkQuerySuccessful_VersionNotAllowed
    VersionNotAllowed = VersionChkQuerySuccessful_VersionNotAllowed
End Enum

Public Enum genmItemsToSearch
    Unknown = 0
End Enum

Public Enum genmJScriptNETMethod
    jscriptnetScriptFromFile = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 18 in alphabetical order, and KF_Contacts at 0 is the default.
''' </summary>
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

''' <summary>
''' NotSet is -1, so a zero-initialised language reads English (0), not NotSet. Current is 100,
''' which leaves 2 to 99 free. English alone has fifteen aliases, so converting 0 to text may give
''' any of those names.
''' </summary>
Public Enum genmLanguage
    NotSet = -1
    English = 0
    English_Canada = 1
    Current = 100
    genmNoLanguage = NotSet
    InvalidLanguage = NotSet
    Language_Null = NotSet
    Language_Unknown = NotSet
    None = NotSet
    NOTDEFINED = NotSet
    ceEnglish = English
    Default_Lang = English
    DefaultLanguage = English
    emLNG_Default = English
    EnglishUSA = English
    enmLanguageDefault = English
    genLanguageDefault = English
    genmLang_Default = English
    genmLanguageDefault = English
    LANG_DEFAULT = English
    Language_US_English = English
    menmLanguage_English = English
    PrimaryLanguage = English
    recENG = English
    zzmLanguageDefault = English
    ENUM_LANG_USERLANG = Current
    genmLanguageEngine = Current
    Lng_Language = Current
    modlngCurLang = Current
    User_Language = Current
End Enum

Public Enum genmLicensableProducts
    genmLicensableProduct_FOX = 0
End Enum

''' <summary>
''' NoError at 0 is the default. The Pool aliases map PoolOk to 0, PoolPath to 1, PoolMachine to 2
''' and PoolDomain to 3, while PoolNone is a value of its own, 6.
''' </summary>
Public Enum genmLicensePoolError
    NoError = 0
    LicensePathIncorrect = 1
    enmPoolError_PKInUseDifferentServer = 2
    enmPoolError_PKInUseUnexpectedProperty = 3
    LicensingNotConfigured = 4
    LicensePoolIdentical = 5
    PoolNone = 6 ' the pool query failed: no match, so the licence check refuses
    enmAllPropertiesMatch = NoError
    PoolOk = NoError
    enmPoolError_LicensePathIncorrect = LicensePathIncorrect
    PoolPath = LicensePathIncorrect
    PoolMachine = enmPoolError_PKInUseDifferentServer
    PoolDomain = enmPoolError_PKInUseUnexpectedProperty
End Enum

''' <summary>
''' licBASIC at 0 is the default type. License_Type_Full (4) is aliased by licUNLIMITED and
''' GENM_LICENSETYPE_TARGET_ALL. Types 2 and 3 have no aliases.
''' </summary>
Public Enum genmLicenseType
    licBASIC = 0
    licFOXBOT = 1
    genmLicenseType_FTX = 2
    genmLicenseType_MultiAdmin = 3
    License_Type_Full = 4
    GENM_LICENSETYPE_FOXTROT = licBASIC
    genmLicenseTypeLitePlus = licBASIC
    FoxBotMassLicense = licFOXBOT
    GENM_LICENSETYPE_RPABOT = licFOXBOT
    genmLicenseType_admbot = licFOXBOT
    genmLicenseType_FoxBot = licFOXBOT
    GENM_LICENSETYPE_TARGET_ALL = License_Type_Full
    licUNLIMITED = License_Type_Full
End Enum

''' <summary>
''' enmListDefault at 0, aliased by Data and VARIABLE, is the default list type. Processes is 1 and
''' Services is 2.
''' </summary>
Public Enum genmListType
    enmListDefault = 0
    Processes = 1
    Services = 2
    Data = enmListDefault
    VARIABLE = enmListDefault
End Enum

''' <summary>
''' ACCDB is 0, EXCEL 1, CSV 2 and emLWT_ToTXT 3. genmSaveList_FileType puts CSV at 1 and its
''' spreadsheet type at 2, the reverse of here, so a file type cannot be moved between the two by
''' number.
''' </summary>
Public Enum genmListWriteType
    ACCDB = 0
    EXCEL = 1
    CSV = 2
    emLWT_ToTXT = 3
    emLWT_ToAccess = ACCDB
    emLWT_ToXLS = EXCEL
    emLWT_ToCSV = CSV
End Enum

''' <summary>
''' RestartEngine is 0 and therefore the default lock type. Wait is 1.
''' </summary>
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

''' <summary>
''' Values are explicit from 0 to 21, with 3, 8 and 15 unnamed, plus 800 and 802 outside that range.
''' Several aliases point at other steps: InitializingDiagProcess is 0, UnLockedHub_Startup is
''' FinalStep (21) and UserAccessCheck is GetLoginInfo (9). A step number alone therefore does not
''' say which name produced it.
''' </summary>
Public Enum genmManagerStartupStep
    STEP0_UNINITIALIZED = 0
    Starting = 1
    SetCurrentDirectory = 2
    ' The hub builds its window and its diag before the splash, at step 0.
    InitializingDiagProcess = STEP0_UNINITIALIZED
    UpgradeEnvironment = 4
    ActivatingLicense = 5
    Startup_Step_ShowMsgBoxBlkFeat = 6
    LockHub_Startup = 7
    UnLockedHub_Startup = FinalStep
    GetLoginInfo = 9
    CurrentUserCheck = 10
    ExperienceLevel = 11
    ApplyingCountriesPreferences = 12
    Loading = 13
    genmManagerStartupStepUpdateAllBotsQueueItems = 14
    ''' <summary>
    ''' The Step3_ to Step5_ members carry numbers in their names that are not their values, 16 to
    ''' 18. By the same token, Step1_Splash is 1 and Step2_LoginPage is 9.
    ''' </summary>
    Step3_CreateRPB = 16
    Step4_CreateTrigger = 17
    Step5_StartApp = 18
    genmFTStartupEndspring = 19
    genmFTStartupGodzilla = 20
    FinalStep = 21
    ''' <summary>
    ''' Step800_Abort is 800 and Startup_Embedded is 802, both outside the 0 to 21 range; 801 is
    ''' unnamed.
    ''' </summary>
    Step800_Abort = 800
    InitializeSplash = Starting
    Startup_Embedded = 802
    sNone = STEP0_UNINITIALIZED
    StartFoxManager = FinalStep
    Step1_Splash = Starting
    AuthenticateLicense = ActivatingLicense
    LockedHub_Startup = LockHub_Startup
    CredentialsForm = GetLoginInfo
    LogIn = GetLoginInfo
    Startup_Step_Logon = GetLoginInfo
    Step2_LoginPage = GetLoginInfo
    Startup_Step_Users = CurrentUserCheck
    ' A failed sign-in goes back to the user access check: the login page.
    UserAccessCheck = GetLoginInfo
    SelectExperienceLevel = ExperienceLevel
    DisplayBotGrid = Step5_StartApp
    AppStartup_Ended = FinalStep
    ManagerStartupComplete = FinalStep
    Startup_Step_Done = FinalStep
    startupStepComplete = FinalStep
End Enum

''' <summary>
''' ERR is 0 and therefore the default message type. INFO is 1 and WARNING is 2.
''' </summary>
Public Enum genmMessageType
    ERR = 0
    INFO = 1
    WARNING = 2
End Enum

''' <summary>
''' Values are explicit from 0 to 3, and Bot at 0 is the default. The aliases rename only 0 to 2;
''' QueueItem (3) has none.
''' </summary>
Public Enum genmMgrFrmDiagDetailsType
    Bot = 0
    Job = 1
    Schedule = 2
    QueueItem = 3
    BotDiagnostics = Bot
    rpaBot = Bot
    Jobs = Job
    rpaJob = Job
    rpaSchedule = Schedule
End Enum

''' <summary>
''' none at 0 is the default, and many names alias Data (1) and Solo (2). The explicit 6, 8, 10, 11
''' and 13 to 19 are separate types, while 3, 4, 5, 7, 9 and 12 are unnamed.
''' </summary>
Public Enum genmMgrJobType
    none = 0
    Data = 1
    Solo = 2
    Trigger_Project = Data
    ' A data job's records are assigned to its bots, each bot taking the next unmarked one.
    AssignedRecords = Data
    BOT = Data
    BotRunner = 6
    ConvertFile = Solo
    FoxBot = 8
    Fusion = Solo
    Import = 10
    InputOutput = 11
    Job = Solo
    MgrJobTypeBotExec = 13
    MgrJobTypeRecordProcessNoBot = 14
    PackageServer = 15
    Process = 16
    Project = 17
    Routine = 18
    Team = 19
    workflow = Data
    zzmMgrNone = none
    DATA_JOB = Data
    ''' <summary>
    ''' Data_Project reads 2 (Solo), whereas workflow and Trigger_Project read 1 (Data).
    ''' </summary>
    Data_Project = Solo
    DataJob = Data
    genmMgrJobTypeData = Data
    genmMgrJobTypeDataJob = Data
    jobData = Data
    mgrJobType_Data = Data
    rpaDatabase = Data
    genmMgrJobTypeSolo = Solo
    genmMgrJobTypeSoloJob = Solo
    SOLO_JOB = Solo
    SoloBot = Solo
    venmMgrJobTypeSolo = Solo
    zzmMgrSoloJob = Solo
End Enum

''' <summary>
''' Values are explicit from 0 to 21, and Unknown at 0 is the default. QueueItemRunState_New also
''' reads 0.
''' </summary>
Public Enum genmMgrQueueItemRunState
    Unknown = 0
    Ready = 1
    WaitingToRun = 2
    Dispatched = 3
    Running = 4
    Pausing = 5
    Paused = 6
    Stopping = 7
    Stopped = 8
    Completed = 9
    [Error] = 10
    NonRecoverable = 11
    Cancelled = 12
    DataEngFinalized = 13
    Interrupted = 14
    Loaded = 15
    LOADING = 16
    NotScheduled = 17
    ProjectCompleted = 18
    Publish = 19
    QueueItemRunState_Resume = 20
    recMgrRun_Retrying = 21
    None = Unknown
    QueueItemRunState_New = Unknown
    genmMgrQueueItemRunStateReady = Ready
    mgrQueueItemRunState_Ready = Ready
    Queued = Ready
    QueueItemRunState_Initialized = Ready
    genmMgrQueueItemRunStateUnassigned = WaitingToRun
    MgrQueueItemRunStatePending = WaitingToRun
    MgrQueueItemRunStateWaitingToRun = WaitingToRun
    recMgrRun_Preparing = WaitingToRun
    Wait = WaitingToRun
    Waiting = WaitingToRun
    Starting = Dispatched
    genmMgrQueueItemRunStateExecuting = Running
    mgrQueueItemRunState_Running = Running
    MgrQueueItemRunStateRunning = Running
    MgrQueueItemRunStateRunningActive = Running
    recRunning = Running
    genmMgrQueueItemRunStatePausing = Pausing
    genmMgrQueueItemRunStatePaused = Paused
    mgrQueueItemRunState_Paused = Paused
    MgrQueueItemRunStatePaused = Paused
    MgrQueueItemRunStateRunPaused = Paused
    MgrQueueItemRunStateSuspended = Paused
    genmMgrQueueItemRunStateStopping = Stopping
    genmMgrQueueItemRunStateStopped = Stopped
    mgrQueueItemRunState_Stopped = Stopped
    MgrQueueItemRunStateStopped = Stopped
    ''' <summary>
    ''' StoppedCanBeRestarted reads Stopped (8), so restartability is not carried by the value.
    ''' </summary>
    StoppedCanBeRestarted = Stopped
    COMPLETE = Completed
    Finished = Completed
    genmMgrQueueItemRunStateFinished = Completed
    Is_Completed = Completed
    mgrQueueItemRunState_Completed = Completed
    Success = Completed
    ''' <summary>
    ''' Seven names alias [Error] (10), among them StoppedWithErrors and
    ''' mgrQueueItemRunState_PartialError.
    ''' </summary>
    Errored = [Error]
    Fail = [Error]
    Failed = [Error]
    genmMgrQueueItemRunStateFailed = [Error]
    mgrQueueItemRunState_PartialError = [Error]
    ''' <summary>
    ''' MgrQueueItemRunStateStartFailed is declared among the [Error] aliases but has its own value,
    ''' 22, so it does not compare equal to [Error] (10).
    ''' </summary>
    MgrQueueItemRunStateStartFailed = 22
    QueueItemRunState_Error = [Error]
    StoppedWithErrors = [Error]
    mgrQueueItemRunState_NonRecoverableError = NonRecoverable
    Aborted = Cancelled
    genmMgrQueueItemRunState_Cancelled = Cancelled
    MgrQueueItemRunStateCancelled = Cancelled
    QueueItemAborted = Cancelled
End Enum

''' <summary>
''' Values are explicit from 0 to 5, and None at 0 is the default, aliased by UNDEFINED. Code and
''' CodeBuilder read API (4), and JobMgr reads System (5).
''' </summary>
Public Enum genmMgrSourceType
    None = 0
    User = 1
    Schedule = 2
    Trigger = 3
    API = 4
    System = 5
    UNDEFINED = None
    genmMgrSourceTypeManual = User
    Manually = User
    Manually_Called = User
    ManualStart = User
    SoloUser = User
    Scheduled = Schedule
    Scheduler = Schedule
    Triggered_Job = Trigger
    Triggers = Trigger
    Application_Programming_Interface = API
    Code = API
    CodeBuilder = API
    JobMgr = System
End Enum

''' <summary>
''' defMgrTimeUnit_Immediate at 0 is the default unit. Only minutes, hours and days have def
''' aliases; seconds has none.
''' </summary>
Public Enum genmMgrTimeUnit
    defMgrTimeUnit_Immediate = 0
    genmMgrTimeUnit_Seconds = 1
    genmMgrTimeUnit_Minutes = 2
    genmMgrTimeUnit_Hours = 3
    genmMgrTimeUnit_Days = 4
    defMgrTimeUnit_Minutes = genmMgrTimeUnit_Minutes
    defMgrTimeUnit_Hours = genmMgrTimeUnit_Hours
    defMgrTimeUnit_Days = genmMgrTimeUnit_Days
End Enum

''' <summary>
''' Stopped at 0 is the default. TT_IdleTask has its own value, 4, while TT_Idle aliases
''' Idle_Trigger (2).
''' </summary>
Public Enum genmMgrTriggerType
    Stopped = 0
    File_Trigger = 1
    Idle_Trigger = 2
    ScheduleItem = 3
    TT_IdleTask = 4
    genmMgrTriggerTypePath = File_Trigger
    TT_File = File_Trigger
    genmMgrTriggerTypeIdle = Idle_Trigger
    TT_Idle = Idle_Trigger
End Enum

''' <summary>
''' Values are explicit from 0 to 16, with 11 unnamed, and Unknown at 0 is the default. The aliases
''' fold many screen names into each view: genmMgrViewDispatching reads Triggers (5), Finished reads
''' History (8), RunningViewDetails reads QueueItems (10) and AlertScreen reads Email_Settings (12).
''' </summary>
Public Enum genmMgrView
    Unknown = 0
    Dashboard = 1
    Bots = 2
    Jobs = 3
    Schedule = 4
    Triggers = 5
    RunningView = 6
    Tracking = 7
    History = 8
    Credentials = 9
    QueueItems = 10
    Email_Settings = 12
    enmMgrAll = 13
    venmGrpMgrIsFTMgr = 14
    genmMgrViewRunningAndBots = 15
    genmMgrViewTriggerwLogs = 16
    NotSet = Unknown
    Unassigned = Unknown
    enmView_Dashboard_Bots = Dashboard
    genmMgrViewDashboard = Dashboard
    mgrViewDashboard = Dashboard
    TileGrid = Dashboard
    All_Bots = Bots
    Bot = Bots
    BotScreen = Bots
    BotView = Bots
    BotView_BotsRunning = Bots
    BotView_BotsScheduled = Bots
    BotView_FTMgr = Bots
    genmMgrViewBots = Bots
    mgrViewBots = Bots
    Add_Project = Jobs
    FTMgrJobs = Jobs
    genmMgrViewJobs = Jobs
    Jobs_FTMgr = Jobs
    JobScreen = Jobs
    JobView = Jobs
    mgrViewJobs = Jobs
    genmMgrViewSchedule = Schedule
    genmMgrViewSchedulingPackages = Schedule
    mgrViewSchedule = Schedule
    Schedule_FTMgr = Schedule
    Schedules = Schedule
    ScheduleScreen = Schedule
    ScheduleView = Schedule
    genmMgrViewTriggers = Triggers
    mgrViewTrigger = Triggers
    Trigger = Triggers
    Trigger_FTMgr = Triggers
    TriggerScreen = Triggers
    TriggersView = Triggers
    genmMgrViewDispatching = Triggers
    eRunningView = RunningView
    genmMgrViewExecution = RunningView
    genmMgrViewRunning = RunningView
    mgrView_RunningView = RunningView
    mgrViewRunning = RunningView
    RUNNING = RunningView
    Running_FTMgr = RunningView
    RunningQueue = RunningView
    RunningScreen = RunningView
    genmMgrViewTracking = Tracking
    mgrViewTracking = Tracking
    Tracking_FTMgr = Tracking
    TrackingScreen = Tracking
    eHistoryView = History
    Finished = History
    genmMgrViewHistory = History
    History_FTMgr = History
    HistoryScreen = History
    HistoryView = History
    mgrViewHistory = History
    CredentialScreen = Credentials
    CredentialView_FTMgr = Credentials
    genmMgrViewCredentials = Credentials
    mgrViewCredentials = Credentials
    FTMgr_Hub_QueueItem_Properties = QueueItems
    genmMgrViewQueue = QueueItems
    genmMgrViewQueueItem = QueueItems
    mgrViewQueueItems = QueueItems
    Queue = QueueItems
    Queue_Item_Workspace = QueueItems
    QueueItemForm = QueueItems
    QUEUES = QueueItems
    RunningViewDetails = QueueItems
    AlertScreen = Email_Settings
End Enum

''' <summary>
''' genmModeNA at 0, aliased by Normal, is the default. genmModeRun is 1 and genmModeX is 2.
''' </summary>
Public Enum genmMode
    genmModeNA = 0
    genmModeRun = 1
    genmModeX = 2
    Normal = genmModeNA
End Enum

Public Enum genmMonitorSelection
    genmMonitorSelectionActive = 0
    genmMonitorSelectionAll = 1
End Enum

''' <summary>
''' Both move enums start with Custom at 0 and list the directions alphabetically. LeadingEdge is
''' therefore 1 for columns but 2 for rows, and TrailingEdge is 4 for columns but 3 for rows.
''' </summary>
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

''' <summary>
''' OK 1 and Cancel 2 match the values of Microsoft.VisualBasic.MsgBoxResult.OK and Cancel. Value 0
''' has no name, so an unset result is neither.
''' </summary>
Public Enum genmMsgBoxResult
    OK = 1
    Cancel = 2
End Enum

''' <summary>
''' genmMute at 0 is the default; toggle is 1 and unmute 2, in alphabetical order.
''' </summary>
Public Enum genmMuteUnmuteType
    genmMute = 0
    genmToggleMuteUnmute = 1
    genmUnmute = 2
End Enum

''' <summary>
''' odlmComma at 0 is the default, and the others run alphabetically from OtherChar 1 to Tab 5.
''' </summary>
Public Enum genmOpenData_Delimiter
    odlmComma = 0
    odlmOtherChar = 1
    odlmPipe = 2
    odlmSemiColon = 3
    odlmSpace = 4
    odlmTab = 5
End Enum

''' <summary>
''' odrFirst at 0 is the default start.
''' </summary>
Public Enum genmOpenDataStartAt
    odrFirst = 0
    odrSpecified = 1
End Enum

''' <summary>
''' odeLast at 0 is the default stop, and odeLastMinus at 1 sits between it and odeSpecified at 2.
''' </summary>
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
End Enum

''' <summary>
''' OpMode_Live at 0 is the default, with genmOpModeTarget as a second name. Values 1 to 4 follow
''' explicitly.
''' </summary>
Public Enum genmOpMode
    OpMode_Live = 0
    forOpModeTest = 1
    genmOpEDIT = 2
    genmOpMode_Macro = 3
    Hidden = 4
    genmOpModeTarget = OpMode_Live
End Enum

''' <summary>
''' odtUnknown at 0 is the default. genmAccess and ProjectDatabase both alias odtAccess (1), and
''' FOXEngineFile aliases FOXEngine (4).
''' </summary>
Public Enum genmOutputDatabaseType
    odtUnknown = 0
    odtAccess = 1
    genmFixed = 2
    genmSQLServerADO = 3
    FOXEngine = 4
    genmAccess = odtAccess
    ProjectDatabase = odtAccess
    FOXEngineFile = FOXEngine
End Enum

''' <summary>
''' Unknown at 0, aliased by None and NoResult, is the default, so a ping that never ran is neither
''' Success (1) nor Failure (2).
''' </summary>
Public Enum genmPingResult
    Unknown = 0
    Success = 1
    Failure = 2
    None = Unknown
    NoResult = Unknown
End Enum

''' <summary>
''' Milliseconds is 0, Minutes 1 and Seconds 2, in alphabetical order, the same numbering as
''' genmWaitForPingTimeoutUnits.
''' </summary>
Public Enum genmPingTimeoutUnits
    Milliseconds = 0
    Minutes = 1
    Seconds = 2
End Enum

''' <summary>
''' genmAction.DeleteCredential reads this 600.
''' </summary>
Public Enum genmPlayListItemType
    Action_DeleteCredential = 600
End Enum

Public Enum genmPowerTargetingMode
    None = 0
End Enum

Public Enum genmPrefDataType
    modDataType_Long = 0
    PrefDataType_Integer = 1
End Enum

''' <summary>
''' Values are explicit from 0 to 10, and the first product is the default. Aliases rename 0, 1, 2,
''' 4 and 5, leaving 3 and 6 to 10 with one name each.
''' </summary>
Public Enum genmProduct
    FOXTROT_SUITE = 0
    FOXTROT_ADMINISTRATOR = 1
    FOXTROT_EXTENDER = 2
    FOXTROT_LEGACY = 3
    enmFoxBot = 4
    Product_FoxHub = 5
    enmFTX_OCR = 6
    enmFTX_Server = 7
    genmProductEdit = 8
    genmProductSemaphore = 9
    genmProduct_FoxtrotX = 10
    FOXTRAN = FOXTROT_SUITE
    Foxtrot = FOXTROT_SUITE
    genmProduct_Admin = FOXTROT_ADMINISTRATOR
    enmFTX_ER = FOXTROT_EXTENDER
    genmProduct_FTX = FOXTROT_EXTENDER
    genmProduct_FoxBot = enmFoxBot
    defProd_FoxHub = Product_FoxHub
    genmProduct_Manager = Product_FoxHub
    genmProductHub = Product_FoxHub
End Enum

''' <summary>
''' enmProductVersionUpdate_None at 0 is the default, with enmProductVersionUpdate_NoUpdate aliasing
''' it. Values 1 to 4 run from a minor update to an unsupported version.
''' </summary>
Public Enum genmProductVersionUpdate
    enmProductVersionUpdate_None = 0
    enmProductVersionUpdate_MinorUpdateAvailable = 1
    enmProductVersionUpdate_MajorUpdateAvailable = 2
    enmProductVersionUpdate_ProductVersionMaintenance = 3
    enmProductVersionUpdate_UnsupportedVersion = 4
    enmProductVersionUpdate_NoUpdate = enmProductVersionUpdate_None
End Enum

''' <summary>
''' Cancel is 0, so an unset response reads as cancel. The zzm aliases rename 0, 1 and 2.
''' </summary>
Public Enum genmProjectAlreadyConvertedNoticeResponse
    Cancel = 0
    OpenOldBotflow = 1
    ConvertAnother = 2
    zzmFileAlreadyConvetedYesNoCancel = Cancel
    zzmFileAlreadyConvetedYesNoOK = OpenOldBotflow
    zzmFileAlreadyConvetedYesNoRetry = ConvertAnother
End Enum

Public Enum genmProjectReadType
    ProjectFileFSP = 0
    zzmProjectTypeFSP = ProjectFileFSP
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

''' <summary>
''' Values are explicit from 0 to 13 in alphabetical order, and BeginsWith at 0 is what an unset
''' rule reads.
''' </summary>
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

''' <summary>
''' qtUndefined at 0 is the default, and the three query kinds follow at 1 to 3.
''' </summary>
Public Enum genmQueryType
    qtUndefined = 0
    qtSelectSpecificRecords = 1
    qtUseQueryBuilder = 2
    qtSelectFromQuery = 3
End Enum

''' <summary>
''' Match at 0 is the default method; Replace is 1.
''' </summary>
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

''' <summary>
''' emRT_Unknown at 0 is the default. The gintREPORTTYPE_ members are 1 to 8 alphabetically, with
''' LatestResults 9 and ParameterReport 10 after them.
''' </summary>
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

''' <summary>
''' genmCSPWaiting is 0 and therefore the default. Success is -1, not 1.
''' </summary>
Public Enum genmResponseCodes
    genmCSPWaiting = 0
    genmCSPSuccess = -1
End Enum

''' <summary>
''' REST Accept and Content-Type share one numbering, 0 to 6. genmSOAPAccept numbers Custom 0, HTML
''' 1 and JSON 2, one below the REST values here (1, 2, 3); only the text-XML 5 and XML 6 members
''' agree.
''' </summary>
Public Enum genmRESTAccept
    genmRESTAccept_ApplicationsXWWWFormUrlEncoded = 0
    genmRESTAccept_Custom = 1
    genmRESTAccept_HTML = 2
    genmRESTAccept_JSON = 3
    genmRESTAccept_TextPlain = 4
    genmRESTAccept_TEXTXML = 5
    genmRESTAccept_XML = 6
End Enum

''' <summary>
''' Basic at 0 is the default authentication and Bearer is 1. genmSOAPAuthentication also puts Basic
''' at 0.
''' </summary>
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

''' <summary>
''' REST and SOAP encodings share one numbering, from ASCII 0 to UTF8 6 alphabetically, so a value
''' means the same encoding in both.
''' </summary>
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

''' <summary>
''' FileName at 0 is the default target and Variable is 1. genmSOAPSaveTo also puts file at 0 and
''' variable at 1.
''' </summary>
Public Enum genmRESTSaveTo
    genmRESTSaveTo_FileName = 0
    genmRESTSaveTo_Variable = 1
End Enum

''' <summary>
''' ROW_MIDDLE_ALIGNED is 0 and therefore the default; top is 1.
''' </summary>
Public Enum genmRowVerticalAlignment
    ROW_MIDDLE_ALIGNED = 0
    ROW_TOP_ALIGNED = 1
End Enum

Public Enum genmRunRepeatOpt
    genmRunRepeatHub = 0
End Enum

''' <summary>
''' IDLE at 0 is the default and has five aliases, among them Stopped and DESIGNMODE. SoloJob and
''' Started alias Running (1). Values 3 to 7 have no aliases.
''' </summary>
Public Enum genmRunState
    IDLE = 0
    Running = 1
    Paused = 2
    genmRunStateAborting = 3
    RestartingEngine = 4
    CancelNow = 5
    Executing_stop = 6
    KILL_RUN = 7
    DESIGNMODE = IDLE
    emRS_Stopped = IDLE
    genmRSStop = IDLE
    rsStop = IDLE
    Stopped = IDLE
    enmRunState_Script_Running = Running
    genmRunStateRunning = Running
    rsRun = Running
    rstRunning = Running
    Run = Running
    SoloJob = Running
    Started = Running
    genmRunStatePaused = Paused
    Pause = Paused
    rsImportPause = Paused
End Enum

Public Enum genmRunWorkflowFieldCollectionType
    iGRPRWC_FILES = 0
End Enum

''' <summary>
''' Values run from emST_Access 0 to emST_Variable 4 in alphabetical order, which puts CSV at 1 and
''' the spreadsheet type at 2.
''' </summary>
Public Enum genmSaveList_FileType
    emST_Access = 0
    emST_CSV = 1
    emST_Excel = 2
    emST_Text = 3
    emST_Variable = 4
End Enum

''' <summary>
''' NoEndDate at 0, aliased by Manual, is the default end type. EndDate is 1 and NumberOfRuns 2.
''' </summary>
Public Enum genmScheduleEndType
    NoEndDate = 0
    EndDate = 1
    NumberOfRuns = 2
    Manual = NoEndDate
    ScheduledDate = EndDate
    NumberOfIterations = NumberOfRuns
End Enum

Public Enum genmScheduleItemType
    Job = 0
End Enum

''' <summary>
''' NONE at 0, aliased by Once, is the default, and the units follow at 1 to 5. genmScheduleType
''' also gives Once 0, but its 1 is Recurring where here 1 is Minutes.
''' </summary>
Public Enum genmScheduleRecurrenceRule
    NONE = 0
    Minutes = 1
    Hours = 2
    Days = 3
    Weekdays = 4
    Weeks = 5
    Once = NONE
End Enum

''' <summary>
''' Once at 0 is the default, with OneTime and venmSchdOnce as aliases. ConditionBased aliases
''' venmSchdContinuous (2).
''' </summary>
Public Enum genmScheduleType
    Once = 0
    Recurring = 1
    venmSchdContinuous = 2
    venmSchdNumOfRuns = 3
    BatcheFile = 4
    RecurringOnce = 5
    OneTime = Once
    venmSchdOnce = Once
    venmSchdRecurring = Recurring
    ConditionBased = venmSchdContinuous
End Enum

''' <summary>
''' TestBotUserIsValid is 2 here but 13 in genmBotTransactionEventType, so the shared name has
''' different numbers in the two enums.
''' </summary>
Public Enum genmServiceTransactionEventType
    ClientRequest_CheckServiceAlive = 0
    StartBot = 1
    TestBotUserIsValid = 2
End Enum

''' <summary>
''' sesSTATUS_DISCONNECTED at 0 is the default, and genmSessionStatusStopped aliases it, so a
''' stopped session and a disconnected one read the same.
''' </summary>
Public Enum genmSessionStatus
    sesSTATUS_DISCONNECTED = 0
    genmSessionStatusRunning = 1
    genmSessionStatusPaused = 2
    genmSessionStatusTargeting = 3
    genmSessionStatusStopped = sesSTATUS_DISCONNECTED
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

''' <summary>
''' Basic at 0 is the default and Oauth is 1.
''' </summary>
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

''' <summary>
''' NumericDate at 0 is the default comparison; Text is 1.
''' </summary>
Public Enum genmSortListComparisonType
    NumericDate = 0
    Text = 1
End Enum

''' <summary>
''' Unknown is 0, Ascending 1 and Descending 2. genmSortOrder uses the same three numbers and names
''' descending DESC.
''' </summary>
Public Enum genmSortListSortMode
    Unknown = 0
    Ascending = 1
    Descending = 2
End Enum

''' <summary>
''' Four aliases rename Ascending (1), while descending has only DESC.
''' </summary>
Public Enum genmSortOrder
    Undefined = 0
    Ascending = 1
    DESC = 2
    AscendingOrder = Ascending
    Sort_ASC = Ascending
    Sort_Ascending = Ascending
    TopToBottom = Ascending
End Enum

Public Enum genmSounds
    Unknown = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 5 in alphabetical order, and T_Hub_CreateDate at 0 is the default.
''' </summary>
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

''' <summary>
''' The only member is 1, with one alias. Value 0 is unnamed, so an unset server type matches
''' nothing.
''' </summary>
Public Enum genmSQLServerType
    MySQL = 1
    enmSQLSTMySql = MySQL
End Enum

''' <summary>
''' genmStackTypeNormal at 0, aliased by TaskListStack, is the default; the error stack is 1.
''' </summary>
Public Enum genmStackType
    genmStackTypeNormal = 0
    genmStackTypeError = 1
    TaskListStack = genmStackTypeNormal
    ErrorTaskStack = genmStackTypeError
End Enum

Public Enum genmStartupStep
    ' No hub step is of this type (ApplyTheme compares it with genmManagerStartupStep): it shares none of their numbers.
    genmStartBeginLoadFinish = -1
End Enum

''' <summary>
''' genmStayOnTopNever at 0 is the default preference; OnlyWhileRunning is 1.
''' </summary>
Public Enum genmStayOnTopPreference
    genmStayOnTopNever = 0
    genmStayOnTopOnlyWhileRunning = 1
End Enum

''' <summary>
''' genmSubtractListColumnAllPopulated at 0 is the default and the custom column is 1.
''' </summary>
Public Enum genmSubtractListColumn
    genmSubtractListColumnAllPopulated = 0
    genmSubtractListColumnCustomColumn = 1
End Enum

''' <summary>
''' All at 0 is the default. LoggedOnly aliases the tagged records (1) and UnloggedOnly the untagged
''' ones (2).
''' </summary>
Public Enum genmTaggedRecordType
    All = 0
    ftagTaggedRecords = 1
    ftagUntaggedRecords = 2
    eAllRecords = All
    enmAllTaggedRecord = All
    enmTaggedRecords = ftagTaggedRecords
    LoggedOnly = ftagTaggedRecords
    enmUnTaggedRecord = ftagUntaggedRecords
    UnloggedOnly = ftagUntaggedRecords
End Enum

''' <summary>
''' enmTargetRecord_CurrentRecord at 0 is the default. The TARGETRECORD_ aliases restate 0 to 5 in
''' order.
''' </summary>
Public Enum genmTargetRecord
    enmTargetRecord_CurrentRecord = 0
    enmTargetRecord_PreviousRecord = 1
    enmTargetRecord_NextRecord = 2
    enmTargetRecord_AllRecords = 3
    enmTargetRecord_ExactRecord = 4
    enmTargetRecord_MarkRecords = 5
    TARGETRECORD_DBCURRENT = enmTargetRecord_CurrentRecord
    TARGETRECORD_DBPREVIOUS = enmTargetRecord_PreviousRecord
    TARGETRECORD_DBNEXT = enmTargetRecord_NextRecord
    TARGETRECORD_DBALL = enmTargetRecord_AllRecords
    TARGETRECORD_DBSPECIFIC = enmTargetRecord_ExactRecord
    TARGETRECORD_DBMARK = enmTargetRecord_MarkRecords
End Enum

''' <summary>
''' taskNormal at 0, aliased by enmTaskNormal and taskStandard, is the default. The error task is 1,
''' start 2, sub 3 and external 4.
''' </summary>
Public Enum genmTaskType
    taskNormal = 0
    genmTaskTypeErrorTask = 1
    gintTASKTYPE_STARTTASK = 2
    taskSub = 3
    gintTASKTYPE_EXTERNAL = 4
    enmTaskNormal = taskNormal
    taskStandard = taskNormal
    ERROR_1 = genmTaskTypeErrorTask
    zzmOnStartup = gintTASKTYPE_STARTTASK
End Enum

''' <summary>
''' genm_None is -1, so a zero-initialised value reads actExcel (0), the first technology, not none.
''' The technologies run from 0 to 7.
''' </summary>
Public Enum genmTechnology
    genm_None = -1
    actExcel = 0
    actAS400 = 1
    actPDF = 2
    actEmail = 3
    genm_FTP = 4
    genm_NWC = 5
    genm_Slack = 6
    gentSQL = 7
    ceTechExcel = actExcel
    genm_Excel = actExcel
    ceTechHLLAPI = actAS400
    genm_Emulator = actAS400
    genm_PDF = actPDF
End Enum

''' <summary>
''' [Default] at 0, aliased by tmDefault and tmUndefined, is the default timing. IMMEDIATE is 1,
''' CUSTOM 2 and INDEFINITE 3, and each has FOX_UIA_ and tm aliases.
''' </summary>
Public Enum genmTiming
    [Default] = 0
    TIMING_IMMEDIATE = 1
    TIMING_CUSTOM = 2
    TIMING_INDEFINITE = 3
    tmDefault = [Default]
    tmUndefined = [Default]
    ExecuteImmediately = TIMING_IMMEDIATE
    FOX_UIA_NOWAIT = TIMING_IMMEDIATE
    TIMING_NOWAIT = TIMING_IMMEDIATE
    tmNonTimeout = TIMING_IMMEDIATE
    FOX_UIA_WAITTIME = TIMING_CUSTOM
    Timeout = TIMING_CUSTOM
    tmCustomTime = TIMING_CUSTOM
    FOX_UIA_UNTILFOUND = TIMING_INDEFINITE
    tmTillSuccess = TIMING_INDEFINITE
    WaitForever = TIMING_INDEFINITE
End Enum

''' <summary>
''' DatabasePrefix is 0, Semicolon 1 and VariablePrefix 2. genmTokenType below numbers Variable 0
''' and DatabaseField 1, putting the variable first where this enum puts the database first.
''' </summary>
Public Enum genmTokenFunctionConst
    DatabasePrefix = 0
    Semicolon = 1
    VariablePrefix = 2
End Enum

''' <summary>
''' Variable at 0 is the default token type, and each of the two types has two aliases.
''' </summary>
Public Enum genmTokenType
    Variable = 0
    DatabaseField = 1
    emTT_Variable = Variable
    Genm_TokenType_Variable = Variable
    emTT_DatabaseField = DatabaseField
    Genm_TokenType_Field = DatabaseField
End Enum

Public Enum genmTraceElapsedTime
    meOff = 0
End Enum

''' <summary>
''' One number a colour; the many spellings of a colour, and of normal and error lines, name it.
''' </summary>
Public Enum genmTraceLineColor
    ''' <summary>
    ''' None at 0 is the default colour, aliased by over twenty names such as Normal, Info and Null.
    ''' Red (2) carries the error names. Magenta is the highest value, 11, and yellow is 10, with
    ''' TraceLineColor_Highlight as its only alias.
    ''' </summary>
    None = 0
    Black = 1
    Red = 2
    DarkRed = 3
    LightRed = 4
    Blue = 5
    DarkBlue = 6
    Cyan = 7
    Gray = 8
    Orange = 9
    enmTraceYellow = 10
    genmTraceLineColor_Magenta = 11
    AdminLevel = None
    clrDefault = None
    clrNormal = None
    [Default] = None
    DEFAULT_COLOR = None
    defaultColor = None
    enmColorDefault = None
    enmTLC_Normal = None
    generic = None
    genmTLC_Default = None
    genmTraceLineColorDefault = None
    genmTraceLineColorNormal = None
    gintTraceLineColor_Default = None
    gintTraceLineColorNormal = None
    Info = None
    LevelFour = None
    meDefault = None
    mtlcRegular = None
    Normal = None
    Null = None
    tlcNormal = None
    TraceLine_NA = None
    TraceLineColor_Normal = None
    ''' <summary>
    ''' Black (1) is a separate value from None (0), so a line set to black does not compare equal
    ''' to a default line.
    ''' </summary>
    Begin = Black
    BlackOnWhite = Black
    blkEntryExit = Black
    ceTraceBlack = Black
    eBlack = Black
    emTLC_Black = Black
    enmTraceBlack = Black
    eTraceLineBlack = Black
    genmTraceLineColor_Black = Black
    genmTraceLineColorBlack = Black
    LineColor_Black = Black
    recBlack = Black
    Trace_Black = Black
    traceLineColorBlack = Black
    TraceTopItemColor = Black
    blkError = Red
    ceTraceRed = Red
    clrError = Red
    clrRed = Red
    emTLC_Red = Red
    enmColorError = Red
    enmTLC_Error = Red
    enmTraceLineColor_Red = Red
    enmTraceRed = Red
    eRed = Red
    [Error] = Red
    ERROR_COLOR = Red
    ErrorText = Red
    eTraceLineRed = Red
    Faulted = Red
    FORCE_RED = Red
    ftcError = Red
    genmTLC_Error = Red
    genmTraceLineColor_Error = Red
    genmTraceLineColor_Red = Red
    genmTraceLineColorError = Red
    genmTraceLineColorRed = Red
    gintTRACELINECOLOR_RED = Red
    gintTraceLineColorError = Red
    gintTraceLineColorException = Red
    gintTraceLineColorFailed = Red
    mediumRed = Red
    menmTraceLineColor_Red = Red
    meRed = Red
    MM_TRACELINECOLOR_ERROR = Red
    RedBrush = Red
    RedOnWhite = Red
    tlcError = Red
    tlcRed = Red
    Trace_Red = Red
    TraceErrSQLErr = Red
    TraceLine_Error = Red
    traceLineColorRed = Red
    recBlue = Blue
    ''' <summary>
    ''' Gray (8) takes the excluded and sub-item names. Blue has one alias, and Cyan, DarkRed,
    ''' LightRed and DarkBlue have none.
    ''' </summary>
    genmTraceLineColor_Excluded = Gray
    meGrayBackground = Gray
    Normal_GrayOnWhite = Gray
    TraceSubItemColor = Gray
    TRC_EXCL_COLOR = Gray
    enmColorWarning = Orange
    TraceLineColor_Highlight = enmTraceYellow
End Enum

Public Enum genmTraceLineType
    genmTraceLineAlways = 0
End Enum

Public Enum genmTraceProcessType
    meDefault = 0
    mePubliclyExposed = 1
End Enum

''' <summary>
''' ITRS_NotStarted at 0, aliased by Stopped, is the default. Armed (1) takes four aliases,
''' including Started and TriggerItemNotExecuted, so a started item and a not-executed one read the
''' same.
''' </summary>
Public Enum genmTriggerItemRunState
    ITRS_NotStarted = 0
    Armed = 1
    Paused = 2
    Disabled = 3
    TriggerItemCompleted = 4
    Stopped = ITRS_NotStarted
    TriggerItemNotExecuted = Armed
    TriggerItemRunStatePending = Armed
    ITRS_Started = Armed
    Started = Armed
End Enum

''' <summary>
''' JRS_Unknown at 0 is the default. Idle aliases JRS_NotStarted (1), so an unset job state is
''' Unknown rather than Idle.
''' </summary>
Public Enum genmTriggerJobRunState
    JRS_Unknown = 0
    JRS_NotStarted = 1
    JRS_InProgress = 2
    JRS_TriggerJobCompleted = 3
    Idle = JRS_NotStarted
    Is_InProgress = JRS_InProgress
End Enum

''' <summary>
''' Values are explicit from 0 to 81 and largely alphabetical up to SlackConnectionAdd (80).
''' genmUndoItemTypeSetErrorTask is appended at 81, so a new undo type needs 82 or above.
''' </summary>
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
    genmUndoItemTypeSetErrorTask = 81
End Enum

Public Enum genmUserAccessLevel
    Unknown = 0
End Enum

Public Enum genmVariableActionRequest
    Unknown = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 10, and text at 0 is the default type. BOOLEAN reads 2 and
''' genmVariableDataTypeDate reads 3, both as aliases of gintVType members.
''' </summary>
Public Enum genmVariableDataType
    gintVTypeText = 0
    gintVTypeNumber = 1
    gintVTypeBoolean = 2
    gintVTypeDate = 3
    gintVTypeDecimal = 4
    genmVariableDataTypeDouble = 5
    gintVTypeSingle = 6
    genmVariableDataTypeInt = 7
    genmVariableDataTypeLong = 8
    gintVTypeShort = 9
    gintVTypeByte = 10
    enmText = gintVTypeText
    [BOOLEAN] = gintVTypeBoolean
    genmVariableDataTypeDate = gintVTypeDate
End Enum

''' <summary>
''' vbnetUndefined at 0 is the default. genmJScriptNETMethod puts its from-file method at 0, while
''' here running from a file is 1.
''' </summary>
Public Enum genmVBNETMethod
    vbnetUndefined = 0
    vbnetExecuteFromFile = 1
End Enum

''' <summary>
''' enmFirstVersionLowerThanSecond at 0, aliased by enmVersionLess, is the default result.
''' Newer-or-equal is 1, so two results cover the three possible outcomes of a comparison.
''' </summary>
Public Enum genmVersionComparison
    enmFirstVersionLowerThanSecond = 0
    enmVersionNewer_EqualTo = 1
    enmVersionLess = enmFirstVersionLowerThanSecond
End Enum

Public Enum genmVersionOperator
    GreaterThanOrEqualTo = 0
End Enum

''' <summary>
''' Values are explicit from 0 to 17, and the task view at 0 is the default. The aliases rename
''' views 0 to 13, leaving 14 to 17 with one name each.
''' </summary>
Public Enum genmViewCenterView
    enmViewTasks = 0
    genmVIEWCENTERVariables = 1
    ViewCredentials = 2
    ExcelConnectionsView = 3
    genmViewEmulatorConnection = 4
    eViewSQLConnections = 5
    FtpConnectionsView = 6
    NWCConnectionsView = 7
    ViewPdfConnections = 8
    ViewSlackConnections = 9
    genmvwEmailAccounts = 10
    FileTemplatesView = 11
    LookupListsView = 12
    genmVIEWCENTERLinkedProjects = 13
    genmViewCenterViewProjectPanel = 14
    genmViewCenterView_Panels_Deployment = 15
    genmViewCenterView_Rule_RulesNode = 16
    vk_Workstation = 17
    genmViewCenterView_Task = enmViewTasks
    genmViewid_ActionGrid = enmViewTasks
    genmViewTaskView = enmViewTasks
    genmvwTasksView = enmViewTasks
    genmViewCenterViewVariables = genmVIEWCENTERVariables
    genmvwVariables = genmVIEWCENTERVariables
    viewVariables = genmVIEWCENTERVariables
    eSes_CredentialsCenWind = ViewCredentials
    genmvwCredentials = ViewCredentials
    genmViewExcelConnection = ExcelConnectionsView
    genmvwExcelConnections = ExcelConnectionsView
    genmvwEmulatorConnections = genmViewEmulatorConnection
    gintViewEmulatorConnections = genmViewEmulatorConnection
    enmViewSQLConnections = eViewSQLConnections
    genmvwSQLConnections = eViewSQLConnections
    viewSQLConnections = eViewSQLConnections
    genmvwFTPConnections = FtpConnectionsView
    genmvwNWCConnections = NWCConnectionsView
    genmvwPdfConnections = ViewPdfConnections
    eViewSlackConnections = ViewSlackConnections
    genmvwSlackConnections = ViewSlackConnections
    gintViewEmailSenderAccounts = genmvwEmailAccounts
    genmvwFileTemplates = FileTemplatesView
    genmvwLookupLists = LookupListsView
    genmViewid_LinkedProjectsGrid = genmVIEWCENTERLinkedProjects
End Enum

''' <summary>
''' genmViewCenterViewFTMgr_None at 0, aliased by Functions, is the default. Bots is 1, Jobs 2 and
''' ScheduleItems 3; genmMgrView numbers Bots 2 and Jobs 3, one above their values here.
''' </summary>
Public Enum genmViewCenterViewFTMgr
    genmViewCenterViewFTMgr_None = 0
    Bots = 1
    Jobs = 2
    ScheduleItems = 3
    Functions = genmViewCenterViewFTMgr_None
    Bot = Bots
    GRID_BOTS = Bots
    ItemsView_FTMgr_Bots = Bots
    vbots = Bots
    GRID_JOBS = Jobs
    ItemsView_FTMgr_Jobs = Jobs
    Job = Jobs
    venmViewIsJob = Jobs
    vjobs = Jobs
    GRID_SCHEDULE_ITEMS = ScheduleItems
    ScheduleItem = ScheduleItems
    venmViewIsScheduleItem = ScheduleItems
End Enum

''' <summary>
''' Values are explicit from 0 to 8 in alphabetical order, so the numbers do not rise with loudness:
''' vlLow is 6 while vlHigh is 3.
''' </summary>
Public Enum genmVolumeLevel
    vlNone = 0
    vlDecrease = 1
    vlExactLevel = 2
    vlHigh = 3
    vlHighest = 4
    vlIncrease = 5
    vlLow = 6
    vlLowest = 7
    vlMedium = 8
End Enum

''' <summary>
''' AppearDialog at 0 is the default; DisappearDialog is 1.
''' </summary>
Public Enum genmWaitForDriveWaitFor
    AppearDialog = 0
    DisappearDialog = 1
End Enum

Public Enum genmWaitForPingTimeoutUnits
    Milliseconds = 0
    Minutes = 1
    Seconds = 2
End Enum

''' <summary>
''' NetworkInterfaceDownThenUp at 0 is the default; the reverse order is 1.
''' </summary>
Public Enum genmWaitForPingWaitFor
    NetworkInterfaceDownThenUp = 0
    NetworkInterfaceUpThenDown = 1
End Enum

''' <summary>
''' KILL is 0 and START 1 here, while genmWaitForServiceWaitFor puts START at 0. Waiting for a start
''' has different numbers in the two enums.
''' </summary>
Public Enum genmWaitForProcessWaitFor
    KILL = 0
    START = 1
End Enum

Public Enum genmWaitForServiceWaitFor
    START = 0
    [STOP] = 1
End Enum

''' <summary>
''' Success at 0 is the default result, and the errors follow at 1 to 6.
''' </summary>
Public Enum genmWin32Error_Lib_UnZip
    Success = 0
    CustomError1 = 1
    CustomError2 = 2
    FileNotExtract = 3
    FileNotFound = 4
    InvalidPath = 5
    UnableToLoad = 6
End Enum

''' <summary>
''' enmWU_UNKNOWN at -1 sits below NONE at 0, so an unset value reads NONE. The aliases map
''' BotUser_Owner, CORP_User and SPECIFY_USER to Exact (2), BotUser_Action to Active (1) and Robot
''' to CORP_Service (3).
''' </summary>
Public Enum genmWindowsUser
    enmWU_UNKNOWN = -1
    NONE = 0
    menmWindowsUser_Active = 1
    menmWindowsUser_Exact = 2
    CORP_Service = 3
    BotUser_Owner = menmWindowsUser_Exact
    CORP_User = menmWindowsUser_Exact
    BotUser_Action = menmWindowsUser_Active
    SPECIFY_USER = menmWindowsUser_Exact
    Robot = CORP_Service
End Enum

Public Enum genmZipDuplicatesMode
    Unknown = 0
End Enum

''' <summary>
''' ssNone at 0 is the default step. ShowBroadcastMessage aliases enmStep_BroadcastMsg (2).
''' </summary>
Public Enum menmStartupStep
    ssNone = 0
    SS_ActivateProduct = 1
    enmStep_BroadcastMsg = 2
    failedPPLicFileOpen = 3
    OFFLINE_LIMIT_IS_EXCEEDED = 4
    ErrorOccured = 5
    enmStep_Exit = 6
    ShowBroadcastMessage = enmStep_BroadcastMsg
End Enum

#End Region
