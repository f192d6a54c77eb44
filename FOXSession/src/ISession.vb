Imports FOXClientLicense
Imports FOXCore
Imports FOXEnum
Imports FOXThemes
Imports FOXWin32

''' <summary>
''' The session as its starter and the programs see it: CSession carries it (and so the hub's
''' CMgrSession). Its events use CSession's delegates.
''' </summary>
Public Interface ISession
    Inherits IDisposable
    ''' <summary>
    ''' The only delegate declared in the interface itself. Every event from BeforeSaveProject
    ''' through LinkedProjectAdded takes its handler type from CSession, while
    ''' BeginSessionRecordUpdate, the last member, uses this one, so its handlers take no arguments.
    ''' </summary>
    Delegate Sub BeginSessionRecordUpdateEventHandler()

    Property FTWin32Helper() As CWin32Helper
    Property Globals() As CGlobals
    Property IsBotLicOverRide() As Boolean
    Property LicenseActivationHelper() As FOXClientLicense.CLicenseActivationHelper
    Property MainImageList() As ImageList
    Property SessionID() As String
    ''' <summary>
    ''' The one read-only property here: callers can assign SessionID through ISession but can only
    ''' read SessionNumber.
    ''' </summary>
    ReadOnly Property SessionNumber() As Integer
    Property SessionSettings() As CSessionSettings
    Property Status() As genmSessionStatus
    Property Theme() As CTheme
    Property Workstation() As CWorkstation
    ''' <summary>
    ''' blnBotFlowJustPublished is ByRef, so besides the Boolean result the implementation can pass
    ''' a second flag back into the caller's variable. blnRaiseEvents has no default here or in
    ''' IsBotFlowUnpublished.
    ''' </summary>
    Function IsBotFlowPublished(strProjectFullPath As String, ByRef blnBotFlowJustPublished As Boolean, blnRaiseEvents As Boolean) As Boolean
    Function IsBotFlowUnpublished(strProjectFullPath As String, blnRaiseEvents As Boolean) As Boolean
    Sub DetectRunningAppsForSupportedTechnologies()
    ''' <summary>
    ''' Returns the button pressed as a MsgBoxResult; venmMessageStyle carries the Visual Basic
    ''' MsgBoxStyle flags, which combine buttons, icon and default button.
    ''' </summary>
    Function DisplayMsgBox(strMessage As String, venmMessageStyle As MsgBoxStyle, strTitle As String) As MsgBoxResult
    ''' <summary>
    ''' strMsg and strTitle are ByRef, so any change the implementation makes to them reaches the
    ''' caller's variables. Of the optional switches only bShowMsg defaults to True; the others
    ''' start False, and intErrNum and intFlags default to 0.
    ''' </summary>
    Sub ErrNotify(ByRef strMsg As String, ByRef strTitle As String, Optional intErrNum As Integer = 0, Optional intFlags As Integer = 0, Optional bShowMsg As Boolean = True, Optional blnDDE As Boolean = False, Optional bEmailNotify As Boolean = False, Optional bEventLog As Boolean = False, Optional bHLLAPILog As Boolean = False)
    ''' <summary>
    ''' Unlike ErrNotify, only the title is ByRef, and the message comes second, defaulting to an
    ''' empty string.
    ''' </summary>
    Function ErrMsgBox(ByRef strTitle As String, Optional strMsg As String = "", Optional intErrNum As Integer = 0, Optional intFlags As Integer = 0) As Integer
    ''' <summary>
    ''' The ID, name and date come back only through the three ByRef arguments, so callers must pass
    ''' variables; intIndex, the last argument, is the only input.
    ''' </summary>
    Function GetDeclaredWebsiteInfo(ByRef intWebsiteID As Integer, ByRef strWebsiteName As String, ByRef datDateDeclared As DateTime, intIndex As Integer) As Boolean
    Sub HandleBusyOleServer(ByVal blnHandle As Boolean, Optional ByVal intRetryTimeMilliseconds As Integer = 0)
    Sub PauseRecording()
    Sub ProcessVariableRequest(venmVariableActionRequest As genmVariableActionRequest, strVariableName As String)
    Sub PromptUserToAddProjectItem(venmItemTypeToAdd As genmViewCenterView)
    Sub SetMode(venmMode As genmMode)
    Sub UpdateView(ByVal venmView As genmViewCenterView)
    Sub UserExperienceLevelChanged()
    Sub ShowVariableContextMenu(ByVal pntContextMenuLoc As System.Drawing.Point, ByVal blnSelectionExists As Boolean, ByVal blnPasteAvailable As Boolean)
    Sub RequestEditAction(ByVal strTaskName As String, ByVal intActionIndex As Integer)
    Sub SelectorTargetingStarted()
    ''' <summary>
    ''' blnAnimateBuilderBar defaults to True, so a call with no arguments passes True.
    ''' </summary>
    Sub SelectorTargetingStopped(Optional ByVal blnAnimateBuilderBar As Boolean = True)
    ''' <summary>
    ''' Only the title is ByRef here; message, error number and flags are required and passed by
    ''' value, unlike ErrNotify's optional ones.
    ''' </summary>
    Sub SessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Sub SessionNotify(ByVal strMsg As String)
    Sub SetActiveAction(intActiveAction As Integer)
    ''' <summary>
    ''' objProject is ByRef, so the implementation may replace the caller's project reference, not
    ''' only change the object it points to.
    ''' </summary>
    Sub SetProjectEdition(ByRef objProject As FOXProject.CProject)
    ''' <summary>
    ''' Same signature as IControlCore.SetLanguage, so a class carrying both interfaces can bind one
    ''' method to both with Implements; events are raised unless the caller passes False.
    ''' </summary>
    Sub SetLanguage(venmLanguage As genmLanguage, Optional blnRaiseEvents As Boolean = True)
    ''' <summary>
    ''' The result comes back through strNewValue and blnValueChanged, both ByRef, while
    ''' strOrigValue is only read; each remaining argument is a separate enum and every one is
    ''' required.
    ''' </summary>
    Sub ShowExpressionBuilderLegacy(strOrigValue As String, ByRef strNewValue As String, ByRef blnValueChanged As Boolean, venmMode As genmExpressionBuilderMode, venmShowFields As genmExpBuilderShowFieldsType, venmShowVariables As genmExpBuilderShowVariablesType, venmShowKeys As genmExpBuilderShowKeysType, venmShowSpecial As genmExpBuilderShowSpecialType, venmShowLookup As genmExpBuilderShowListType, venmShowLoops As genmExpBuilderShowLoopType, venmShowInsert As genmExpBuilderShowInsertType, venmShowImage As genmExpBuilderShowImageType, venmShowEmulatorKeys As genmExpBuilderShowEmulatorKeyType, venmDefaultView As genmExpressionBuilderView)
    ''' <summary>
    ''' Packs the settings into one CExpBldrArgs passed ByRef, so the implementation can hand back a
    ''' different object as well as the Boolean result.
    ''' </summary>
    Function ShowExpressionBuilder(ByRef objExpBldrArgs As FOXCore.CExpBldrArgs) As Boolean
    ''' <summary>
    ''' The chosen path comes back through strSelectedFilePath; filter, default path and default
    ''' extension default to empty strings and the title to "Select File".
    ''' </summary>
    Function ShowFileDialog(hwndOwner As IntPtr, ByRef strSelectedFilePath As String, Optional strFileFilter As String = "", Optional strDefaultPath As String = "", Optional strTitle As String = "Select File", Optional strDefaultExt As String = "") As Boolean
    Sub ShowManageDeclarationsForm(ByVal blnIsBotFlow As Boolean)
    Sub ShowWhatsNewScreen()
    Sub StartRecording()
    Sub ShowHelp(strArticleName As String)
    ''' <summary>
    ''' All three arguments are ByRef, so the implementation can hand a splash message, a startup
    ''' step and a recordset back to the caller alongside the Boolean result.
    ''' </summary>
    Function StartSession(ByRef strSplashScreenMessage As String, ByRef venmStartupStep As menmStartupStep, ByRef objRecordSet As DAO.Recordset) As Boolean
    ''' <summary>
    ''' The recordset is ByVal here but ByRef in ReInitSessionRecord, so only the latter can replace
    ''' the caller's reference; both can still act on the recordset object itself.
    ''' </summary>
    Sub UpdateSessionRecord(objRecordSet As DAO.Recordset)
    Sub ReInitSessionRecord(ByRef objRecordSet As DAO.Recordset)
    ''' <summary>
    ''' Each event's handler type is a delegate nested in CSession, so implementers and handlers
    ''' must match CSession's signatures rather than ones declared here.
    ''' </summary>
    Event BeforeSaveProject As CSession.BeforeSaveProjectEventHandler
    Event AfterSaveProject As CSession.AfterSaveProjectEventHandler
    Event ProcessVariableRequested As CSession.ProcessVariableRequestedEventHandler
    Event ProcessLogTemplateRequestEvent As CSession.ProcessLogTemplateRequestEventEventHandler
    Event CurrentOrStartupTaskChanged As CSession.CurrentOrStartupTaskChangedEventHandler
    Event ExplodeFormLayoutEnginesEvent As CSession.ExplodeFormLayoutEnginesEventEventHandler
    Event UserExperienceLevelChanged_Event As CSession.UserExperienceLevelChanged_EventEventHandler
    Event RequestResetFoxtrot As CSession.RequestResetFoxtrotEventHandler
    Event RecPtrWillChange As CSession.RecPtrWillChangeEventHandler
    Event RecPtrChangeCompleted As CSession.RecPtrChangeCompletedEventHandler
    Event WaitMsgLoad As CSession.WaitMsgLoadEventHandler
    Event WaitMsgRecProcessed As CSession.WaitMsgRecProcessedEventHandler
    Event WaitMsgProgress As CSession.WaitMsgProgressEventHandler
    Event WaitMsgClose As CSession.WaitMsgCloseEventHandler
    Event FTQuery As CSession.FTQueryEventHandler
    Event SaveTaskBeforeRunning As CSession.SaveTaskBeforeRunningEventHandler
    Event RecValWillChange As CSession.RecValWillChangeEventHandler
    Event RecValChangeCompleted As CSession.RecValChangeCompletedEventHandler
    Event DatabaseBOF As CSession.DatabaseBOFEventHandler
    Event DatabaseEOF As CSession.DatabaseEOFEventHandler
    Event BeforeOpenDatabase As CSession.BeforeOpenDatabaseEventHandler
    Event AfterOpenDatabase As CSession.AfterOpenDatabaseEventHandler
    Event BeforeCloseDatabase As CSession.BeforeCloseDatabaseEventHandler
    Event AfterCloseDatabase As CSession.AfterCloseDatabaseEventHandler
    Event OpModeChanged As CSession.OpModeChangedEventHandler
    Event OwnerChanged As CSession.OwnerChangedEventHandler
    Event WriteMachine As CSession.WriteMachineEventHandler
    Event SessionIDChanged As CSession.SessionIDChangedEventHandler
    Event UserWillChange As CSession.UserWillChangeEventHandler
    Event UserChangeCompleted As CSession.UserChangeCompletedEventHandler
    Event WriteUser As CSession.WriteUserEventHandler
    Event StayOnTopChanged As CSession.StayOnTopChangedEventHandler
    Event WriteUserFilters As CSession.WriteUserFiltersEventHandler
    Event WriteUserText As CSession.WriteUserTextEventHandler
    Event RefreshView As CSession.RefreshViewEventHandler
    Event UpdateViewEvent As CSession.UpdateViewEventEventHandler
    Event RPMChange As CSession.RPMChangeEventHandler
    Event RPMTimeRemChange As CSession.RPMTimeRemChangeEventHandler
    Event Beep As CSession.BeepEventHandler
    Event SessionTerminate As CSession.SessionTerminateEventHandler
    Event CommandEvent As CSession.CommandEventEventHandler
    Event TaskMissing As CSession.TaskMissingEventHandler
    Event DSNInvalid As CSession.DSNInvalidEventHandler
    Event WriteLogEntry As CSession.WriteLogEntryEventHandler
    Event EmailWebpage As CSession.EmailWebpageEventHandler
    Event ResetPreviewImageEvent As CSession.ResetPreviewImageEventEventHandler
    Event ShowFileFolderPromptDialog As CSession.ShowFileFolderPromptDialogEventHandler
    Event ShowPrompt As CSession.ShowPromptEventHandler
    Event ShowPromptCredential As CSession.ShowPromptCredentialEventHandler
    Event ShowExpressionBuilderEvent As CSession.ShowExpressionBuilderEventEventHandler
    Event ShowExpressionBuilderEventLegacy As CSession.ShowExpressionBuilderEventLegacyEventHandler
    Event UpdateExecutionPointer As CSession.UpdateExecutionPointerEventHandler
    Event PromptUserToAddProjectItemEvent As CSession.PromptUserToAddProjectItemEventEventHandler
    Event EnableUndoButton As CSession.EnableUndoButtonEventHandler
    Event EnableRedoButton As CSession.EnableRedoButtonEventHandler
    Event ActionsInTaskModified As CSession.ActionsInTaskModifiedEventHandler
    Event ItemsViewModified As CSession.ItemsViewModifiedEventHandler
    Event ProjectPanelModified As CSession.ProjectPanelModifiedEventHandler
    Event RequestCloseImagePreviewForm As CSession.RequestCloseImagePreviewFormEventHandler
    Event RequestCloseImageViewerForm As CSession.RequestCloseImageViewerFormEventHandler
    Event RequestOpenImagePreviewForm As CSession.RequestOpenImagePreviewFormEventHandler
    Event RequestOpenImageViewerForm As CSession.RequestOpenImageViewerFormEventHandler
    ''' <summary>
    ''' Six events, a Set and a Clear for each of the after, before and error tasks, each with its
    ''' own delegate type.
    ''' </summary>
    Event AfterClearAfterTask As CSession.AfterClearAfterTaskEventHandler
    Event AfterClearBeforeTask As CSession.AfterClearBeforeTaskEventHandler
    Event AfterClearErrorTask As CSession.AfterClearErrorTaskEventHandler
    Event AfterSetAfterTask As CSession.AfterSetAfterTaskEventHandler
    Event AfterSetBeforeTask As CSession.AfterSetBeforeTaskEventHandler
    Event AfterSetErrorTask As CSession.AfterSetErrorTaskEventHandler
    Event AfterConnectionDeleted As CSession.AfterConnectionDeletedEventHandler
    Event LinkedProjectAdded As CSession.LinkedProjectAddedEventHandler
    ''' <summary>
    ''' These four properties follow the events. Core and Diag have the same types as in
    ''' IControlCore, so one CSession member can serve both interfaces.
    ''' </summary>
    Property BuildDef() As CBuildDef
    Property Core() As CCore
    Property CurrentUser() As CUser
    Property Diag() As FOXDiag.CDiag
    Event BeginSessionRecordUpdate As ISession.BeginSessionRecordUpdateEventHandler
End Interface
