' Declares the delegate types that fix the handler signatures for CSession's notifications. These
' cover recording, status and mode changes, record and database navigation, prompts and dialogs,
' project, connection and list changes, and wait-message progress. No logic lives here; each
' delegate only fixes a parameter list. Many parameters are ByRef, which lets a handler write a
' value back into the variable the raiser passed, so those signatures work as requests that return
' an answer, such as a user's response, a picture or a success flag. ByVal parameters are input
' only and cannot be changed for the raiser.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports FOXConstants
Imports DraroRa
Imports FOXEnum
Imports FOXDiag
Imports FOXEncrypt
Imports GalvaTor
Imports FOXCore
Imports FOXHubAlerts
Imports FOXTimer
Imports FOXProject
Imports FOXTargetTech
Imports FOXTarget
Imports FOXWin32
Imports MibeVik
Imports FOXTechPDF


Partial Public Class CSession
    Implements IDisposable, IControlCore, ISession

#Region " X Library Events "

#Region " Form Override Events "

    ''' <summary>
    ''' Passes a task name and an action index as plain values, so handlers receive no object
    ''' references.
    ''' </summary>
    Public Delegate Sub RequestEditActionEventEventHandler(strTaskName As String, intActionIndex As Integer)
    ''' <summary>
    ''' Plain ByVal strings, so the address, subject and body are input only and a handler cannot
    ''' change them.
    ''' </summary>
    Public Delegate Sub EmailWebpageEventHandler(strEmailAddress As String, strSubject As String, strBody As String)

#End Region

    Public Delegate Sub RecordingStartedEventHandler()
    Public Delegate Sub StartRecordingEventEventHandler()
    Public Delegate Sub PauseRecordingEventEventHandler()
    Public Delegate Sub ResumeRecordingEventEventHandler()
    ''' <summary>
    ''' Of the recording signatures, only stop carries an argument, a cancel flag the other
    ''' recording signals lack.
    ''' </summary>
    Public Delegate Sub StopRecordingEventEventHandler(blnCancelRecording As Boolean)
    Public Delegate Sub ModeChangedEventHandler(venmMode As genmMode)
    ''' <summary>
    ''' The will-change signature receives the old status and the completed one the new status, so a
    ''' handler subscribed to both sees the transition as two values. Record values and the record
    ''' pointer use the same old/new pairing below.
    ''' </summary>
    Public Delegate Sub StatusWillChangeEventHandler(venmOldStatus As genmSessionStatus)
    Public Delegate Sub StatusChangeCompletedEventHandler(venmNewStatus As genmSessionStatus)
    Public Delegate Sub ProcessVariableRequestedEventHandler(venmVariableActionRequest As genmVariableActionRequest, strVariableName As String)
    ''' <summary>
    ''' ByRef lets a handler replace the CDiag reference held by the raiser, not just read it.
    ''' </summary>
    Public Delegate Sub DisplayTraceLogEventHandler(ByRef objDiagnostics As CDiag)
    Public Delegate Sub StopTraceEventHandler()
    Public Delegate Sub ProjectPanelModifiedEventHandler(strResult As String)
    Public Delegate Sub ProcessRemoteRecordOnMainThreadEventHandler(objRecord As CRecord)
    ''' <summary>
    ''' Both field-value delegates pass the value ByRef as Object, so a handler can put a different
    ''' value, of any type, into the raiser's variable.
    ''' </summary>
    Public Delegate Sub RecValWillChangeEventHandler(strFieldName As String, ByRef vntOldFieldVal As Object)
    Public Delegate Sub RecValChangeCompletedEventHandler(strFieldName As String, ByRef vntNewFieldVal As Object)
    ''' <summary>
    ''' objPic is an output slot: the handler assigns the picture for strIconKey and the raiser
    ''' reads it after the call. If no handler assigns it, it keeps whatever the raiser put there.
    ''' </summary>
    Public Delegate Sub GetIconEventEventHandler(strIconKey As String, ByRef objPic As stdole.StdPicture)
    ''' <summary>
    ''' blnOkayToProceed is ByRef so the handler's answer returns to the raiser, while the project
    ''' type is input only.
    ''' </summary>
    Public Delegate Sub ShowConvertProjectNoticeEventHandler(ByRef blnOkayToProceed As Boolean, venmProjectType As genmProjectReadType)
    ''' <summary>
    ''' The only argument is the handler's answer, written back through ByRef.
    ''' </summary>
    Public Delegate Sub ShowConvertProjectAgainNoticeEventHandler(ByRef venmProjectAlreadyConvertedResponse As genmProjectAlreadyConvertedNoticeResponse)
    ''' <summary>
    ''' Message, title and response are all ByRef, so a handler may rewrite the text as well as
    ''' return its choice; btnDefault is ByVal and serves only as input.
    ''' </summary>
    Public Delegate Sub FTQueryEventHandler(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, btnDefault As genmMsgBoxResult)
    ''' <summary>
    ''' Here only the title is ByRef; the message, error number, flags and session ID cannot be
    ''' changed by a handler.
    ''' </summary>
    Public Delegate Sub FTErrorEventHandler(strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer, strSessionID As String)
    Public Delegate Sub UserWillChangeEventHandler()
    Public Delegate Sub UserChangeCompletedEventHandler()
    Public Delegate Sub OwnerChangedEventHandler()

    ''' <summary>
    ''' Every argument is ByRef: a handler fills strValue, Response and blnSuccess for the raiser to
    ''' read back, and can even replace the CAction reference.
    ''' </summary>
    Public Delegate Sub ShowPromptEventHandler(ByRef objAction As CAction, ByRef strValue As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    ''' <summary>
    ''' Follows the plain prompt pattern, with the credential name, user name and password also
    ''' returned through ByRef strings.
    ''' </summary>
    Public Delegate Sub ShowPromptCredentialEventHandler(ByRef objAction As CAction, ByRef strCredential As String, ByRef strUsername As String, ByRef strPassword As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    Public Delegate Sub ClipboardUnavailableEventHandler()
    Public Delegate Sub ClipboardAvailableEventHandler()
    ''' <summary>
    ''' The three flags are independent Booleans, so any combination can be requested with a single
    ''' log line.
    ''' </summary>
    Public Delegate Sub WriteLogEntryEventHandler(strLog As String, blnCopyrightStamp As Boolean, blnHeader As Boolean, blnBlankLine As Boolean)
    Public Delegate Sub WriteUserEventHandler(strUsername As String)
    Public Delegate Sub WriteMachineEventHandler(strMachineName As String)
    Public Delegate Sub WriteUserFiltersEventHandler(strUsername As String)
    Public Delegate Sub WriteUserTextEventHandler(strUsername As String) 'PSC-C-1093 '
    Public Delegate Sub UserExperienceLevelChanged_EventEventHandler()
    ''' <summary>
    ''' Combines clearing, moving to an action position and deselecting in one call;
    ''' intMoveToActionPtr is a plain Integer with no range fixed by the signature.
    ''' </summary>
    Public Delegate Sub SetActionSelectionEventHandler(blnClearAllSelectedActions As Boolean, intMoveToActionPtr As Integer, blnDeselectPrevCurrentAction As Boolean)
    ''' <summary>
    ''' The prompt and auto-save flags are independent, and the signature does not prevent both
    ''' being True.
    ''' </summary>
    Public Delegate Sub SessionTerminateEventHandler(blnPromptForDirtySave As Boolean, blnAutoSave As Boolean)
    Public Delegate Sub DiagToolsModeChangedEventHandler(venmDiagToolsMode As genmDiagToolsMode)
    Public Delegate Sub EnableRedoButtonEventHandler(blnEnabled As Boolean)
    Public Delegate Sub EnableUndoButtonEventHandler(blnEnabled As Boolean)
    Public Delegate Sub UpdateExecutionPointerEventHandler()
    Public Delegate Sub HighlightVariableEventHandler(strVariableName As String)
    Public Delegate Sub SelectorTargetingStoppedEventEventHandler(blnAnimateBuilderBar As Boolean)
    Public Delegate Sub SelectorTargetingStartedEventEventHandler()
    Public Delegate Sub ExplodeFormLayoutEnginesEventEventHandler(blnExplode As Boolean)
    Public Delegate Sub PrefsSavedEventHandler()
    Public Delegate Sub DatabaseBOFEventHandler()
    Public Delegate Sub DatabaseEOFEventHandler()

    Public Delegate Sub InitializeEventHandler()

    Public Delegate Sub UpdateSelectorIconEventEventHandler()

    Public Delegate Sub StayOnTopChangedEventHandler(blnNewStayOnTopValue As Boolean)

    Public Delegate Sub BringTinyFormToFrontEventHandler()

    Public Delegate Sub DSNInvalidEventHandler(strDSN As String)

    Public Delegate Sub CurrentOrStartupTaskChangedEventHandler()
    Public Delegate Sub ReadyChangeEventHandler()

    ''' <summary>
    ''' Completed carries the new record pointer and will-change the old one, matching the status
    ''' pair above.
    ''' </summary>
    Public Delegate Sub RecPtrChangeCompletedEventHandler(intNewRecPtr As Integer)
    Public Delegate Sub RecPtrWillChangeEventHandler(intOldRecPtr As Integer)
    Public Delegate Sub DirtyChangedEventHandler()

    ''' <summary>
    ''' The older expression-builder request passes every display option as a separate enum argument
    ''' and returns the result through strNewValue and blnValueChanged. The delegate on the next
    ''' line carries these options in a single CExpBldrArgs object instead.
    ''' </summary>
    Public Delegate Sub ShowExpressionBuilderEventLegacyEventHandler(strOrigValue As String, ByRef strNewValue As String, ByRef blnValueChanged As Boolean, venmMode As genmExpressionBuilderMode, venmShowFields As genmExpBuilderShowFieldsType, venmShowVariables As genmExpBuilderShowVariablesType, venmShowKeys As genmExpBuilderShowKeysType, venmShowSpecial As genmExpBuilderShowSpecialType, venmShowLookup As genmExpBuilderShowListType, venmShowLoops As genmExpBuilderShowLoopType, venmShowInsert As genmExpBuilderShowInsertType, venmShowImage As genmExpBuilderShowImageType, venmShowEmulatorKeys As genmExpBuilderShowEmulatorKeyType, venmDefaultView As genmExpressionBuilderView)
    ''' <summary>
    ''' Both the options object and blnResult are ByRef, so a handler can return the outcome and
    ''' also replace the argument object.
    ''' </summary>
    Public Delegate Sub ShowExpressionBuilderEventEventHandler(ByRef objExpBldrArgs As CExpBldrArgs, ByRef blnResult As Boolean)


    Public Delegate Sub ReadProjectFailedEventHandler()

    Public Delegate Sub UpdateViewEventEventHandler(venmView As genmViewCenterView)

    Public Delegate Sub RequestViewChangeEventEventHandler(venmNewView As genmViewCenterView)

    ''' <summary>
    ''' Modified items are named by string indexes in a List, so one notification can cover several
    ''' items of a single view.
    ''' </summary>
    Public Delegate Sub ItemsViewModifiedEventHandler(venmModifiedView As genmViewCenterView, lstViewIndexesModified As List(Of String))

    Public Delegate Sub RunStateChangedEventHandler(intRunState As genmRunState)
    ''' <summary>
    ''' strLabel is ByRef so a handler may alter the label; the bounds and the progress-bar and
    ''' modal flags are input only.
    ''' </summary>
    Public Delegate Sub WaitMsgLoadEventHandler(ByRef strLabel As String, intMin As Integer, intMax As Integer, bShowProgBar As Boolean, bModal As Boolean)
    ''' <summary>
    ''' Progress comes as current and maximum record numbers; for example, 25 of 100 means a quarter
    ''' of the records are done.
    ''' </summary>
    Public Delegate Sub WaitMsgRecProcessedEventHandler(intCurRec As Integer, intMaxRec As Integer)
    Public Delegate Sub WaitMsgCloseEventHandler()
    Public Delegate Sub WaitMsgProgressEventHandler()

    Public Delegate Sub SendDDECommandEventHandler(strCommand As String, strChannel As String)
    Public Delegate Sub CommandEventEventHandler(strCommand As String)
    Public Delegate Sub ClearCurrentTaskEventHandler(ByRef objTask As CTask)
    Public Delegate Sub RefreshViewEventHandler()
    Public Delegate Sub PromptUserToAddProjectItemEventEventHandler(venmItemTypeToAdd As genmViewCenterView)
    Public Delegate Sub ShowVariableContextMenuEventEventHandler(pntContextMenuLoc As Point, blnSelectionExists As Boolean, blnPasteAvailable As Boolean)
    Public Delegate Sub ShowLockedWebsiteMsgEventHandler(strWebsiteName As String)
    Public Delegate Sub ClearRecentDocsEventHandler()
    Public Delegate Sub ProjectPublishChangedEventHandler(blnPublish As Boolean, blnNewProject As Boolean, blnRaiseEvents As Boolean)
    Public Delegate Sub SessionIDChangedEventHandler()

    Public Delegate Sub ShowWhatsNewScreenEventEventHandler() 'PSC-CXM-1314'

    Public Delegate Sub ListRowCountChangedEventHandler(strListName As String, intRowCount As Integer) 'E2E-HS-1485'

    ''' <summary>
    ''' The chosen path and the success flag come back through ByRef, as in the other prompt
    ''' delegates.
    ''' </summary>
    Public Delegate Sub ShowFileFolderPromptDialogEventHandler(ByRef objAction As CAction, ByRef strUserSelection As String, ByRef blnSuccess As Boolean) 'PSC-CXM-1229' '

    'PSC-CXM-836 Start
    Public Delegate Sub EmailAccountChangedEventHandler(objEmailAccount As CEmailAccount, strOldLetter As String) 'PSC-CXM-836 '
    Public Delegate Sub EmailAccountDeletedEventHandler(strLetter As String) 'PSC-CXM-836 '
    ''' <summary>
    ''' objEmailAccount is ByRef, so a handler may replace the account the raiser holds. The folder
    ''' names arrive as a List, whose contents a handler can change even though the argument is
    ''' ByVal, because List is a reference type.
    ''' </summary>
    Public Delegate Sub EmailAccountPromptForCommonFoldersEventHandler(ByRef objEmailAccount As CEmailAccount, lstFolderNames As List(Of String))
    'PSC-CXM-836 End

    'PSC-CXM-828 Start
    Public Delegate Sub PdfConnectionAddedEventHandler(objPdfConnection As CPdfConnection) 'PSC-CXM-828 '
    ''' <summary>
    ''' Like the Excel connection signature further down, this pairs the connection object with its
    ''' original letter.
    ''' </summary>
    Public Delegate Sub PdfConnectionChangedEventHandler(objPdfConnection As CPdfConnection, strOriginalLetter As String) 'PSC-CXM-828 '
    'PSC-CXM-828 End

    'PSC-ENT-16- START
    Public Delegate Sub OpModeChangedEventHandler()
    Public Delegate Sub BotflowUnPublishedEventHandler(blnPublish As Boolean, blnNewProjet As Boolean)
    Public Delegate Sub UpdatePublisheBotflowEventHandler(intBotflowIndex As Integer, intProductKeyID As Integer)
    Public Delegate Sub ShowDeclareFormEventHandler(strNameToDeclair As String, strSignatureToDeclair As String, blnIsEmbeddedBrowser As Boolean, blnIsBotFlow As Boolean)
    'PSC-ENT-16 - END

    Public Delegate Sub LookupListAddedEventHandler(strLookupListName As String, strDescription As String, intEntries As Integer, venmListType As genmListType)
    Public Delegate Sub LookupListDeletedEventHandler(strLookupListName As String)
    'E2E CXM-432
    Public Delegate Sub ShowManageDeclarationFormEventEventHandler(blnIsBotFlow As Boolean)

    Public Delegate Sub ShowDeclaredLimitReachedMsgEventHandler(blnIsBotFlow As Boolean)
    ''' <summary>
    ''' Takes one event ID and nine positional strings: three for the description and three for each
    ''' of two detail lines. It also takes a file-verification flag and an alternate path.
    ''' </summary>
    Public Delegate Sub LogHistoryEventHandler(venmHistoryEventID As genmHistoryEventID, strDescriptionParam1 As String, strDescriptionParam2 As String, strDescriptionParam3 As String, strDetail1Param1 As String, strDetail1Param2 As String, strDetail1Param3 As String, strDetail2Param1 As String, strDetail2Param2 As String, strDetail2Param3 As String, blnVerifyFile As Boolean, strAlternatePath As String)
    Public Delegate Sub SaveTaskBeforeRunningEventHandler() 'E2E-CXM-492 '

    'PSC-CXM-1322 -- START'
    Public Delegate Sub OpenProjectLocationOnMainThreadEventHandler(strProjectID As String, strProjectLocation As String) 'PSC-CXM-1322 '
    Public Delegate Sub OpenProjectCoreOnMainThreadEventHandler(strProjectID As String, objProject As CProject) 'PSC-CXM-1322 '
    'PSC-CXM-1322 -- END'

    'PSC-CXM-1457 Begin
    Public Delegate Sub RequestResetFoxtrotEventHandler()

    'E2E-CXM-978 
    Public Delegate Sub RPMChangeEventHandler(dblRPM As Double)
    Public Delegate Sub RPMTimeRemChangeEventHandler(strTimeRem As String)

    'PSC-CXM-1071 Start'
    Public Delegate Sub RequestEditPhotoEventEventHandler() 'PSC-CXM-1071 '
    'PSC-CXM-1071 End'

    'PSC-CXM-1319 -- START'
    Public Delegate Sub CloseRPABotEventHandler() 'PSC-CXM-1319 '
    'PSC-CXM-1319 -- END'

    Public Delegate Sub BeforeCloseDatabaseEventHandler(strTableName As String)
    ''' <summary>
    ''' Before-close passes the table being closed, and before-open passes the previous table name.
    ''' </summary>
    Public Delegate Sub BeforeOpenDatabaseEventHandler(strOldTableName As String)
    Public Delegate Sub BeforeOpenProjectEventHandler(strProjectName As String)
    Public Delegate Sub BeforeSaveProjectEventHandler()
    Public Delegate Sub DisplayRecentDocEventHandler(strDisplayCaption As String, strFullPath As String)
    Public Delegate Sub ExcelConnectionAddedEventHandler()
    ''' <summary>
    ''' The added signature directly above takes no arguments, while the changed one identifies the
    ''' connection and its original letter.
    ''' </summary>
    Public Delegate Sub ExcelConnectionChangedEventHandler(objExcelConnection As CExcelConnection, strOriginalLetter As String)
    ''' <summary>
    ''' The retry interval is in milliseconds; for example, 500 is half a second.
    ''' </summary>
    Public Delegate Sub HandleBusyOleServerEventEventHandler(blnHandle As Boolean, intRetryTimeMilliseconds As Integer)
    ''' <summary>
    ''' obj is an untyped ByRef slot, so a handler may assign any object back to the raiser.
    ''' </summary>
    Public Delegate Sub IconsEventEventHandler(ByRef obj As Object)
    Public Delegate Sub LinkedProjectAddedEventHandler()
    Public Delegate Sub LinkedProjectDeletedEventHandler()
    Public Delegate Sub ProcessLogTemplateRequestEventEventHandler(venmLogTemplateRequest As genmLogTemplateRequest, strFileTemplateName As String)
    Public Delegate Sub RefreshRecentDocsEventHandler()
    Public Delegate Sub RequestCloseImagePreviewFormEventHandler()
    Public Delegate Sub RequestCloseImageViewerFormEventHandler()
    ''' <summary>
    ''' Uses the Windows Forms FormWindowState enum, so the requested state is Normal, Minimized or
    ''' Maximized.
    ''' </summary>
    Public Delegate Sub RequestMainFormStateChangeEventEventHandler(venmNewState As FormWindowState)
    Public Delegate Sub RequestOpenImagePreviewFormEventHandler()
    Public Delegate Sub RequestOpenImageViewerFormEventHandler()
    Public Delegate Sub RequestRemoteProjectOnMainThreadEventHandler()
    Public Delegate Sub ResetPreviewImageEventEventHandler()
    Public Delegate Sub SelectorPrefChangedEventHandler()
    ''' <summary>
    ''' The active action is given as an Integer position, not as an object.
    ''' </summary>
    Public Delegate Sub SetActiveActionEventEventHandler(intActiveAction As Integer)
    ''' <summary>
    ''' Only the missing task's name is passed, with no task object.
    ''' </summary>
    Public Delegate Sub TaskMissingEventHandler(strMissingTaskName As String)

#End Region

End Class
