' Declares the state fields and public events of a session class that implements IDisposable,
' IControlCore and ISession. The class is marked Partial, so its members can be spread over
' several source files of the same class. Its fields hold references to action and target
' definitions, engines, theme, language, licensing and the main form, plus flags, counters, dates
' and session records, each at its type default until assigned. Three engine fields are declared
' WithEvents so that methods of the class can handle their events through Handles clauses. Its
' many public events let callers attach handlers and react to project, recording, targeting,
' clipboard, connection and status changes.
Option Explicit On
Imports FOXCollection.CCollection
Imports FOXCollection.COrderedCollection
Imports FOXTechImages
Imports FOXTechPDF
Imports DraroRa
Partial Public Class CSession
    Implements IDisposable
    Implements IControlCore
    Implements ISession

#Region "Constant declarations"
    Private Const mstrLICENSE_FILE_PASSWORD As String = "<license-file-password>"
#End Region

#Region "Private declarations"
    ''' <summary>
    ''' Plain Form reference with no WithEvents, so the class cannot use Handles clauses on it; it
    ''' is Nothing until assigned.
    ''' </summary>
    Private mobjMainForm As Form

    Private mobjActionDefs As FOXProject.CActionDefs
    Private mobjActionGroupDefs As FOXProject.CActionGroupDefs
    Private mobjConstants As FOXConstants.CConstants
    Private mobjBuildDef As FOXCore.CBuildDef
    Private mobjTheme As FOXThemes.CTheme
    Private mobjMainImageList As ImageList
    Private mobjEngine_Search As FOXTarget.CEngine_Search
    ''' <summary>
    ''' Because this field is WithEvents, assigning a new engine moves any Handles-based handlers
    ''' from the old instance to the new one automatically, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents mobjEngine_Tokens As FOXTokens.CEngine_Tokens
    Private mobjEngine_ScriptControl As FOXCore.CEngine_ScriptControl
    ''' <summary>
    ''' Also WithEvents, so the same automatic handler rewiring applies whenever this encryption
    ''' engine reference is replaced or cleared.
    ''' </summary>
    Private WithEvents mobjEncryption As FOXEncryptionHelper.CEngine_Encryption
    Private mobjTargetInfoDefs As FOXProject.CTargetInfoDefs
    Private mobjTargetEmulatorDef As FOXTechHllapi.CEmulatorDef
    Private mobjFTWin32 As FOXWin32.CWin32Helper
    Private mobjLicActivationHelper As FOXClientLicense.CLicenseActivationHelper
    Private mobjGlobals As FOXCore.CGlobals
    Private mobjFoxtrotAppIcon As Drawing.Icon
    ''' <summary>
    ''' WithEvents as well, so language events reach Handles-based methods of this class only while
    ''' the field points at an instance.
    ''' </summary>
    Private WithEvents mobjLanguage As FOXLanguage.CLanguage
    Private mobjSpecialItems As FOXCore.CSpecialItems
    Private mobjWorkstation As FOXCore.CWorkstation
    Private mobjLastRecord As DraroRa.CRecord
    Private mobjBotRunState As DraroRa.CBotRunState
    ''' <summary>
    ''' Boolean fields from here on start as False, so any setting they represent is off until code
    ''' in the class sets it.
    ''' </summary>
    Private mblnAlviTroContentverseBuild As Boolean
    Private mblnEventLog As Boolean
    Private mblnExplodeFormLayoutEngines As Boolean
    ''' <summary>
    ''' Enum fields start at the member whose underlying value is zero, so the initial HTML document
    ''' status depends on how that enumeration is numbered.
    ''' </summary>
    Private mvenmHTMLDocStatus As FOXEnum.genmHTMLDocStatus
    Private mblnReady As Boolean
    Private mblnRequireLogins As Boolean
    ''' <summary>
    ''' Nothing until assigned, so code that reads the session ID before it is set must allow for a
    ''' null string.
    ''' </summary>
    Private mstrSessionID As String
    Private mvenmSessionStatus As FOXEnum.genmSessionStatus
    Private mblnStayOnTop As Boolean
    Private mobjMainFormRectBeforeTargeting As FOXWin32.CRect
    Private mobjScreenInfo As FOXWin32.CScreenInfo
    Private mblnDeclarationAdded As Boolean
    ''' <summary>
    ''' Date fields start at Date.MinValue, so a comparison against a recent timestamp treats an
    ''' unset update time as older than any real one.
    ''' </summary>
    Private mdatLastWebsiteUpdate As Date
    Private mdatLastBotflowUpdate As Date
    Private mstrManagerConfigPath As String
    ''' <summary>
    ''' Both record references start as Nothing and are independent fields; setting one does not
    ''' change the other.
    ''' </summary>
    Private mobjCurrentRecord As DraroRa.CRecord
    ''' <summary>
    ''' These integer fields start at zero, and VB integer arithmetic with overflow checks on raises
    ''' an OverflowException past Integer.MaxValue rather than wrapping.
    ''' </summary>
    Private mintSemNum As Integer
    Private mintBotLicNum As Integer
    Private mintFTXLicNum As Integer
    Private mobjSelectedEmailAccount As GalvaTor.CEmailAccount
    Private mintRunCounter As Integer
    Private mblnBotLicenseOverRide As Boolean

    ''' <summary>
    ''' Each event uses an explicitly named delegate type; RaiseEvent with no attached handler does
    ''' nothing, so raising any of these events is harmless when nobody listens.
    ''' </summary>
    Public Event RequestMainFormStateChangeEvent As RequestMainFormStateChangeEventEventHandler
    Public Event FTError As FTErrorEventHandler
    Public Event GetIconEvent As GetIconEventEventHandler
    Public Event IconsEvent As IconsEventEventHandler
    Public Event CloseRPABot As CloseRPABotEventHandler
    Public Event ShowManageDeclarationFormEvent As ShowManageDeclarationFormEventEventHandler
    Public Event ShowDeclareForm As ShowDeclareFormEventHandler
    Public Event ShowDeclaredLimitReachedMsg As ShowDeclaredLimitReachedMsgEventHandler
    Public Event ShowLockedWebsiteMsg As ShowLockedWebsiteMsgEventHandler
    Public Event SetActionSelection As SetActionSelectionEventHandler
    Public Event SetActiveActionEvent As SetActiveActionEventEventHandler
    Public Event OpenProjectLocationOnMainThread As OpenProjectLocationOnMainThreadEventHandler
    Public Event OpenProjectCoreOnMainThread As OpenProjectCoreOnMainThreadEventHandler
    Public Event ProcessRemoteRecordOnMainThread As ProcessRemoteRecordOnMainThreadEventHandler
    Public Event RequestRemoteProjectOnMainThread As RequestRemoteProjectOnMainThreadEventHandler
    Public Event AfterSetCurrentTask As AfterSetCurrentTaskEventHandler
    Public Event ClearCurrentTask As ClearCurrentTaskEventHandler
    Public Event ReadProjectFailed As ReadProjectFailedEventHandler
    Public Event LogHistory As LogHistoryEventHandler
    Public Event ShowVariableContextMenuEvent As ShowVariableContextMenuEventEventHandler
    Public Event HighlightVariable As HighlightVariableEventHandler
    Public Event RequestEditActionEvent As RequestEditActionEventEventHandler
    Public Event RequestEditPhotoEvent As RequestEditPhotoEventEventHandler
    Public Event RequestViewChangeEvent As RequestViewChangeEventEventHandler
    Public Event HandleBusyOleServerEvent As HandleBusyOleServerEventEventHandler
    Public Event StartRecordingEvent As StartRecordingEventEventHandler
    Public Event RecordingStarted As RecordingStartedEventHandler
    Public Event PauseRecordingEvent As PauseRecordingEventEventHandler
    Public Event ResumeRecordingEvent As ResumeRecordingEventEventHandler
    Public Event StopRecordingEvent As StopRecordingEventEventHandler
    Public Event UpdateSelectorIconEvent As UpdateSelectorIconEventEventHandler
    Public Event UpdatePublisheBotflow As UpdatePublisheBotflowEventHandler
    Public Event RefreshRecentDocs As RefreshRecentDocsEventHandler
    Public Event SelectorTargetingStartedEvent As SelectorTargetingStartedEventEventHandler
    Public Event SelectorTargetingStoppedEvent As SelectorTargetingStoppedEventEventHandler
    Public Event SelectorPrefChanged As SelectorPrefChangedEventHandler
    Public Event ClearRecentDocs As ClearRecentDocsEventHandler
    Public Event DisplayRecentDoc As DisplayRecentDocEventHandler
    Public Event SendDDECommand As SendDDECommandEventHandler
    Public Event ShowWhatsNewScreenEvent As ShowWhatsNewScreenEventEventHandler
    Public Event RunStateChanged As RunStateChangedEventHandler
    Public Event DiagToolsModeChanged As DiagToolsModeChangedEventHandler
    Public Event DisplayTraceLog As DisplayTraceLogEventHandler
    Public Event StopTrace As StopTraceEventHandler
    Public Event ClipboardAvailable As ClipboardAvailableEventHandler
    Public Event ClipboardUnavailable As ClipboardUnavailableEventHandler
    Public Event DirtyChanged As DirtyChangedEventHandler
    Public Event Initialize As InitializeEventHandler
    Public Event StatusWillChange As StatusWillChangeEventHandler
    Public Event StatusChangeCompleted As StatusChangeCompletedEventHandler
    Public Event ReadyChange As ReadyChangeEventHandler
    Public Event AfterCloseProject As AfterCloseProjectEventHandler
    Public Event BeforeOpenProject As BeforeOpenProjectEventHandler
    Public Event AfterOpenProject As AfterOpenProjectEventHandler
    Public Event ShowConvertProjectNotice As ShowConvertProjectNoticeEventHandler
    Public Event ShowConvertProjectAgainNotice As ShowConvertProjectAgainNoticeEventHandler
    ''' <summary>
    ''' A Double field declared among the events; it starts at 0.0 and is private, unlike the public
    ''' events around it.
    ''' </summary>
    Private mdblRPM As Double
    Public Event LinkedProjectDeleted As LinkedProjectDeletedEventHandler
    Public Event LookupListDeleted As LookupListDeletedEventHandler
    Public Event LookupListAdded As LookupListAddedEventHandler
    Public Event ListRowCountChanged As ListRowCountChangedEventHandler
    Public Event ExcelConnectionAdded As ExcelConnectionAddedEventHandler
    Public Event ExcelConnectionChanged As ExcelConnectionChangedEventHandler
    Public Event PdfConnectionAdded As PdfConnectionAddedEventHandler
    Public Event PdfConnectionChanged As PdfConnectionChangedEventHandler
    Public Event EmailAccountChanged As EmailAccountChangedEventHandler
    Public Event EmailAccountDeleted As EmailAccountDeletedEventHandler
    Public Event EmailAccountPromptForCommonFolders As EmailAccountPromptForCommonFoldersEventHandler
    Public Event BasicTargetingToggled As BasicTargetingToggledEventHandler
    Public Event PrefsSaved As PrefsSavedEventHandler
    ''' <summary>
    ''' The only event here bound to an interface member with Implements, so a caller that holds
    ''' just an ISession reference can subscribe to it; the other events need a CSession-typed
    ''' reference.
    ''' </summary>
    Public Event BeginSessionRecordUpdate As ISession.BeginSessionRecordUpdateEventHandler Implements ISession.BeginSessionRecordUpdate
    Public Event ModeChanged As ModeChangedEventHandler
    Public Event BringTinyFormToFront As BringTinyFormToFrontEventHandler
    Public Event ProjectPublishChanged As ProjectPublishChangedEventHandler
    Public Event BotflowUnPublished As BotflowUnPublishedEventHandler
    ''' <summary>
    ''' Starts as False; in the IDisposable pattern this class implements, a flag like this records
    ''' whether disposal has already run.
    ''' </summary>
    Private mblnDisposedValue As Boolean

#End Region

End Class
