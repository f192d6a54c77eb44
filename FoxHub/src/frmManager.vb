' Declares, for one part of the main form class, the fixed names, sizes and object fields that the
' form's other code works with. String constants give one spelling for each menu, popup-menu,
' button and list-column key, so renaming a value here changes every place that uses the constant.
' Integer and Double constants hold layout sizes and positions. Private fields hold the form's
' service, session, data and thread objects. Fields marked WithEvents let the form's other methods
' handle those objects' events with Handles clauses.
Imports FOXEnum
Imports FOXEnum.genmGeneral
Imports FOXEnum.genmFoxHubLegacy

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmManager
   Inherits System.Windows.Forms.Form

#Region " Private Constants "

   'Width is 100 & 998 is height if startup, but MUST set Minimum size to 400,100 and set "Startup" to "defaultLocation" INITIALLY within Designer through the 'Me.MinimumSize' via the properties view.

   Private Const mintHEADER_HEIGHT As Integer = 30           'HEADER DEFAULT= 30
   ''' <summary>
   ''' Width in pixels for the main navigation bar, five times the 30-pixel header height above it.
   ''' </summary>
   Private Const mintMAIN_NAVBAR_WIDTH As Integer = 150

   ''' <summary>
   ''' Names for the log menu and its entries. The names ending in Div sit between the other
   ''' entries, in the same order as these constants.
   ''' </summary>
   Private Const mstrMENU_DIAG_LOG As String = "mnuLog"
   Private Const mstrMENU_DIAG_LOG_STARTTOFILE As String = "mnuLogStartToFile"
   Private Const mstrMENU_DIAG_LOG_DIV1 As String = "mnuLogDiv1"
   Private Const mstrMENU_DIAG_LOG_START As String = "mnuLogStart"
   Private Const mstrMENU_DIAG_LOG_STOP As String = "mnuLogStop"
   Private Const mstrMENU_DIAG_LOG_CANCEL As String = "mnuLogCancel"
   ''' <summary>
   ''' Names for the tools menu entries. They are plain strings, so code that looks items up by
   ''' these names must use the same spelling and case.
   ''' </summary>
   Private Const mstrMENU_DIAG_TOOLS As String = "mnuTools"
   Private Const mstrMENU_DIAG_TOOLS_DIAGVIEW1 As String = "mnuToolsDiagView1"
   Private Const mstrMENU_DIAG_TOOLS_DIAGVIEW2 As String = "mnuToolsDiagView2"
   Private Const mstrMENU_DIAG_TOOLS_DIV1 As String = "mnuToolsDiv1"
   Private Const mstrMENU_DIAG_TOOLS_SHOWFUTUREFEATURES As String = "mnuToolsShowFutureFeatures"
   Private Const mstrMENU_DIAG_TOOLS_CLEAREXPERIENCELEVEL As String = "mnuToolsClearExperienceLevel"
   Private Const mstrMENU_DIAG_TOOLS_DIV2 As String = "mnuToolsDiv2"
   Private Const mstrMENU_DIAG_TOOLS_LANGUAGEMARKERS As String = "mnuToolsLanguageMarkers"
   Private Const mstrMENU_DIAG_TOOLS_LANGUAGEMARKERSNUMBERED As String = "mnuToolsLanguageMarkersNumbered"
   Private Const mstrMENU_DIAG_TOOLS_DIV3 As String = "mnuToolsDiv3"
   ''' <summary>
   ''' The value spells the entry as mnuToolsGoToFTManagerMdb. Code that searches by this string
   ''' must match it exactly.
   ''' </summary>
   Private Const mstrMENU_DIAG_TOOLS_GO_TO_FTMANAGER_MDB As String = "mnuToolsGoToFTManagerMdb"

   ''' <summary>
   ''' Name keys for the queue and history buttons.
   ''' </summary>
   Private Const mstrBUTTON_QUEUE As String = "btnQueue"
   Private Const mstrBUTTON_HISTORY As String = "btnHistory"
   ''' <summary>
   ''' Both bounds are 456. If both are applied to the calendar view, a width of 300 is raised to
   ''' 456 and a width of 600 is cut to 456, so the view always ends up exactly 456 pixels wide.
   ''' </summary>
   Private Const mintCALENDARVIEW_MAX_WIDTH As Integer = 456
   Private Const mintCALENDARVIEW_MIN_WIDTH As Integer = 456
   '******************************************************
   'MENU 3: Help
   Private Const mstrMENU_HELP As String = "mnuHelp"
   ''' <summary>
   ''' Entries of the help menu. The Div name sits between the help and about entries.
   ''' </summary>
   Private Const mstrMENU_HELP_HELP As String = "mnuHelpHelp"
   Private Const mstrMENU_HELP_DIV1 As String = "mnuHelpDiv1"
   Private Const mstrMENU_HELP_ABOUT As String = "mnuHelpAbout"
   '***************************************************************
   'MENU 1: Version
   Private Const mstrMENU_VERSION As String = "mnuVersion"
   ''' <summary>
   ''' Sits under the version-menu heading but holds the account menu's name.
   ''' </summary>
   Private Const mstrMENU_ACCOUNT As String = "mnuAccount"

   ''' <summary>
   ''' Names for the popup menu of the system-tray icon: show, a divider, then exit.
   ''' </summary>
   Private Const mstrPOPUPMENU_SYSTRAY As String = "mnuPopupSysTray"
   Private Const mstrPOPUPMENU_SYSTRAY_SHOW As String = "mnuPopupSysTrayShow"
   Private Const mstrPOPUPMENU_SYSTRAY_DIV1 As String = "mnuPopupSysTrayDiv1"
   Private Const mstrPOPUPMENU_SYSTRAY_EXIT As String = "mnuPopupSysTrayExit"

   ''' <summary>
   ''' Names for the queue list's popup menu.
   ''' </summary>
   Private Const mstrPOPUPMENU_QUEUE As String = "mnuPopupQueue"
   Private Const mstrPOPUPMENU_QUEUE_RUN As String = "mnuPopupQueueRun"
   Private Const mstrPOPUPMENU_QUEUE_STOP As String = "mnuPopupQueueStop"
   Private Const mstrPOPUPMENU_QUEUE_PAUSE As String = "mnuPopupQueuePause"
   Private Const mstrPOPUPMENU_QUEUE_DETAILSDIV As String = "mnuPopupQueueDetailsDiv"
   Private Const mstrPOPUPMENU_QUEUE_DELETE As String = "mnuPopupQueueDelete"
   Private Const mstrPOPUPMENU_QUEUE_TRIGGERDIV As String = "mnuPopupQueueTriggerDiv"
   ''' <summary>
   ''' The value ends in GotoTrigger, not just Trigger. String searches must use the value, not the
   ''' constant's name.
   ''' </summary>
   Private Const mstrPOPUPMENU_QUEUE_TRIGGER As String = "mnuPopupQueueGotoTrigger"
   Private Const mstrPOPUPMENU_QUEUE_SCHEDULEDIV As String = "mnuPopupQueueScheduleDiv"
   ''' <summary>
   ''' As with the trigger entry, the value carries Goto while the constant's name does not.
   ''' </summary>
   Private Const mstrPOPUPMENU_QUEUE_SCHEDULE As String = "mnuPopupQueueGotoSchedule"
   Private Const mstrPOPUPMENU_QUEUE_DETAILS As String = "mnuPopupQueueDetails"

   ''' <summary>
   ''' Names for the bots list's popup menu.
   ''' </summary>
   Private Const mstrPOPUPMENU_BOTS As String = "mnuPopupBots"
   Private Const mstrPOPUPMENU_BOTS_FIND As String = "mnuPopupBotsFind"
   Private Const mstrPOPUPMENU_BOTS_FINDDIV As String = "mnuPopupBotsFindDiv"
   Private Const mstrPOPUPMENU_BOTS_ADD As String = "mnuPopupBotsAdd"
   Private Const mstrPOPUPMENU_BOTS_EDIT As String = "mnuPopupBotsEdit"
   Private Const mstrPOPUPMENU_BOTS_DELETE As String = "mnuPopupBotsDelete"
   ''' <summary>
   ''' The constant is named RESET but its value says Restart. Code that matches item names must use
   ''' the Restart spelling.
   ''' </summary>
   Private Const mstrPOPUPMENU_BOTS_RESET As String = "mnuPopupBotsRestart"
   Private Const mstrPOPUPMENU_BOTS_PAUSE As String = "mnuPopupBotsPause"
   Private Const mstrPOPUPMENU_BOTS_RESUME As String = "mnuPopupBotsResume"
   Private Const mstrPOPUPMENU_BOTS_DETAILSDIV As String = "mnuPopupBotsDetailsDiv"
   Private Const mstrPOPUPMENU_BOTS_PAUSERESUMEDIV As String = "mnuPopupBotsPauseResumeDiv"
   Private Const mstrPOPUPMENU_BOTS_DETAILS As String = "mnuPopupBotsDetails"

   ''' <summary>
   ''' Names for the jobs list's popup menu, including a run entry with its own divider.
   ''' </summary>
   Private Const mstrPOPUPMENU_JOBS As String = "mnuPopupJobs"
   Private Const mstrPOPUPMENU_JOBS_ADD As String = "mnuPopupJobsAdd"
   Private Const mstrPOPUPMENU_JOBS_EDIT As String = "mnuPopupJobsEdit"
   Private Const mstrPOPUPMENU_JOBS_DELETE As String = "mnuPopupJobsDelete"
   Private Const mstrPOPUPMENU_JOBS_DETAILSDIV As String = "mnuPopupJobsDetailsDiv"
   Private Const mstrPOPUPMENU_JOBS_DETAILS As String = "mnuPopupJobsDetails"
   Private Const mstrPOPUPMENU_JOBS_RUN As String = "mnuPopupJobsRun"
   Private Const mstrPOPUPMENU_JOBS_RUNDIV As String = "mnuPopupJobsRunDiv"

   ''' <summary>
   ''' The history popup menu has a single delete entry.
   ''' </summary>
   Private Const mstrPOPUPMENU_HISTORY As String = "mnuPopupHistory"
   Private Const mstrPOPUPMENU_HISTORY_DELETE As String = "mnuPopupHistoryDelete"

   ''' <summary>
   ''' Names for the scheduled-items popup menu. Enable and disable are separate entries.
   ''' </summary>
   Private Const mstrPOPUPMENU_SCHEDULEITEMS As String = "mnuPopupScheduleItems"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_ADD As String = "mnuPopupScheduleItemsAdd"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_EDIT As String = "mnuPopupScheduleItemsEdit"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_DELETE As String = "mnuPopupScheduleItemsDelete"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_ENABLE As String = "mnuPopupScheduleItemsEnable"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_DISABLE As String = "mnuPopupScheduleItemsDisable"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV As String = "mnuPopupScheduleItemsDetailsDiv"
   Private Const mstrPOPUPMENU_SCHEDULEITEMS_DETAILS As String = "mnuPopupScheduleItemsDetails"

   ''' <summary>
   ''' Keys for the scheduled-items list columns. Each value starts with COLUMN_ rather than the
   ''' mstr prefix, so code that matches columns by key must use these exact strings.
   ''' </summary>
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_ID As String = "COLUMN_SCHEDULEITEM_ID"
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULE As String = "COLUMN_SCHEDULEITEM_SCHEDULE"
   ''' <summary>
   ''' The constant is named TYPE, but its value ends in SCHEDULETYPE.
   ''' </summary>
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_TYPE As String = "COLUMN_SCHEDULEITEM_SCHEDULETYPE"
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_NAME As String = "COLUMN_SCHEDULEITEM_NAME"
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_SOURCE As String = "COLUMN_SCHEDULEITEM_SOURCE"
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_BOTS As String = "COLUMN_SCHEDULEITEM_BOTS"
   Private Const mstrCOLUMN_KEY_SCHEDULEITEM_COUNTDOWN As String = "COLUMN_SCHEDULEITEM_COUNTDOWN"

   ''' <summary>
   ''' Names for the trigger-items popup menu. Unlike the schedule menu, it lists disable before
   ''' enable.
   ''' </summary>
   Private Const mstrPOPUPMENU_TRIGGERITEMS As String = "mnuPopupTriggerItems"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_ADD As String = "mnuPopupTriggerItemsAdd"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_EDIT As String = "mnuPopupTriggerItemsEdit"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_DELETE As String = "mnuPopupTriggerItemsDelete"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_DETAILSDIV As String = "mnuPopupTriggerItemsDetailsDiv"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_DISABLE As String = "mnuPopupTriggerItemsDisable"
   Private Const mstrPOPUPMENU_TRIGGERITEMS_ENABLE As String = "mnuPopupTriggerItemsEnable"
#End Region

#Region " Private Variables "

   ''' <summary>
   ''' Declared without WithEvents, so no Handles clause on this form can receive this object's
   ''' events.
   ''' </summary>
   Private mobjBuildDef As FOXCore.CBuildDef

#Region " Foxtrot - General "
   'R15.x Everything to find bots and handle events now located within this new object...
   Private WithEvents mobjDiag As FOXDiag.CDiag

   ''' <summary>
   ''' WithEvents field. Assigning a different theme object moves the form's Handles-bound handlers
   ''' to the new instance.
   ''' </summary>
   Private WithEvents mobjTheme As FOXThemes.CTheme

   ''' <summary>
   ''' The hub listener and service client are both WithEvents fields, so this form's handlers can
   ''' react to their events.
   ''' </summary>
   Private WithEvents mobjHubListener As DraroRa.CHubListener
   Private WithEvents mobjServiceClient As DraroRa.CServiceClient
   ''' <summary>
   ''' The session starter is a plain field, while the session object on the next line is
   ''' WithEvents. Only the session's events can be bound with Handles.
   ''' </summary>
   Private mobjSessionStarter As FOXSession.CSessionStarter
   Private WithEvents mobjSession As FOXSession.CMgrSession
   Private WithEvents mobjUsers As FOXCore.CUsers
   ''' <summary>
   ''' Unlike the queue items on the next line, the bots collection is not WithEvents, so its events
   ''' cannot be handled through Handles clauses.
   ''' </summary>
   Private mobjBots As DraroRa.CBots
   Private WithEvents mobjQueueItems As DraroRa.CQueueItems
   Private mobjLanguage As FOXLanguage.CLanguage

   'Control the alert / reports...
   Private WithEvents mobjEmailAccount As FOXHubAlerts.CEmailAlert

   'Control the startup...

   Private mdictCurMonthScheduledItems As Dictionary(Of Date, List(Of DraroRa.CScheduleItem))
   ''' <summary>
   ''' Holds the manager configuration object. It is Nothing until the form's other code assigns it.
   ''' </summary>
   Private mobjMgrConfig As FOXSession.CMgrConfig

   'License
   Private mobjDataProjectHistory As CDataProjectHistory
   ''' <summary>
   ''' These fields are plain fields, not WithEvents. They stay Nothing until assigned.
   ''' </summary>
   Private mobjDelegatedRecords As CDelegatedRecords
   Private mobjDataImport As FOXCore.CDataImport
   Private mobjEngineTokens As FOXTokens.CEngine_Tokens
   Private mobjConstants As FOXConstants.CConstants

   'API
   Private mobjAPIClient As FoxHubAPI.CAppAPIClient
   '''API End

   Private mobjLoadBotStatusThread As Threading.Thread
   ''' <summary>
   ''' Two separate thread references. Starting a new thread into either field overwrites the
   ''' reference, but the earlier thread is not stopped.
   ''' </summary>
   Private mobjResetBotThread As Threading.Thread
   ''' <summary>
   ''' A List of bots, declared next to the reset thread. A List allows the same bot to appear more
   ''' than once.
   ''' </summary>
   Private mlstBotsToReset As List(Of DraroRa.CBot)

   ''' <summary>
   ''' An Integer field that starts at 0 until the form's other code sets it.
   ''' </summary>
   Private mintSessionHistoryID As Integer

   'Drag support for the split panel...

   Private Const mdblLOGOTOPPERCENT_MIDDLEPOS As Double = 0.3
   ''' <summary>
   ''' Both values lie between 0 and 1. Multiplied by a 500-pixel height, they give 150 pixels and
   ''' 50 pixels.
   ''' </summary>
   Private Const mdblLOGOTOPPERCENT_TOPPOS As Double = 0.1

   ''' <summary>
   ''' List of strings. It is Nothing until created and has no duplicate check, so code that needs
   ''' each entry once must test Contains before adding.
   ''' </summary>
   Private mlstQueueItemsLoading As List(Of String)

#End Region

#End Region

  'Required by the Windows Form Designer

End Class
