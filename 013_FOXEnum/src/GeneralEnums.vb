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
End Enum

Public Enum genmBoxDisplayTimeType
    Unknown
    Seconds
    Milliseconds
End Enum

Public Enum genmBoxThickness
    Unknown
    Tiny
    Small
    Medium
    Large
End Enum

Public Enum genmBoxTransparency
    Unknown
    None
    Some
    Very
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
End Enum

Public Enum genmClearCredentialClearType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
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
End Enum

Public Enum genmClearFieldTargetRecord
    Unknown
    CurrentRecord
    AllRecords
    RecordRange
    ExactRecord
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
End Enum

Public Enum genmCloseAppSaveOptions
    ''' <summary>
    ''' No member is 0, so an unset value matches none of the three options.
    ''' </summary>
    SaveChanges = 1
    DiscardChanges = 2
    PromptToSave = 3
End Enum


Public Enum genmCollectionKeyType
    Legacy
    Credential
End Enum

Public Enum genmColumnHorizontalAlignment
    Unknown

    Left
    Center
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
End Enum

Public Enum genmCreateListColumnColumnPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstColumn
    LastColumn
    SpecificColumn
End Enum

Public Enum genmCreateListRowRowPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstRow
    LastRow
    SpecificRow
End Enum

Public Enum genmCsvDelimiter
    Unknown 'Not Used or Defined But There Just In Case
    Comma
    Pipe
    Semicolon
    [Space]
    Tab
    Other
End Enum
Public Enum genmCustomWaitUnit
    ''' <summary>
    ''' Seconds is 0 and therefore the default. Unknown is only present when set on purpose.
    ''' </summary>
    Unknown = -1
    Seconds
    Minutes
    Hours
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
End Enum

Public Enum genmDeleteCredentialDeleteType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
End Enum

Public Enum genmDeleteListColumnPosition
    Unknown
    AllEmpty
    ExactColumn
End Enum

Public Enum genmDeleteListRowPosition
    Unknown
    AllEmpty
    ExactRow
End Enum

Public Enum genmDeleteListType
    Unknown
    SelectListName
    SpecificListName
    AllExceptSelected
    AllLists
End Enum

Public Enum genmDeleteVariableDeleteType
    Unknown
    SpecificVariables
    AllExceptSpecificVariables
    AllVariables
    ExactVariable
End Enum

Public Enum genmDiagToolsMode
    Off = 0
    FullDiagTools = 1
    StartLogToolsOnly = 2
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
End Enum

#End Region
