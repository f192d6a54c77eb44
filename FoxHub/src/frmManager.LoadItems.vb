' Loads the hub's stored queue, schedule and trigger items into the running session, and locks the
' hub or logs the user out. LoadQueueItems reads each stored queue item and opens its project,
' plus its database for data jobs. It wraps these in a new CQueueItem and passes that to
' LoadQueueItem, which restores the saved run state and adds the item to mobjQueueItems.
' LoadScheduleItems and LoadTriggerItems fill the session's schedule and trigger collections from
' the manager configuration. All methods except JobOrUnknown share one error pattern: trace the
' error, print it, then resume at the next statement.
Imports System.Reflection
Imports FOXDiag
Imports DraroRa

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    'maps to variables

#Region "Command Functions"

    ''' <summary>
    ''' Rebuilds the runnable queue from the stored queue items. Each item that is not cancelled
    ''' gets its project opened with fresh per-project collections, and a missing or unpublished
    ''' botflow produces a cancelled history entry and an alert instead. Data jobs also get their
    ''' database opened. A new CQueueItem then goes to LoadQueueItem, and hub token values are
    ''' applied to it. Returns True once the loop finishes, even when individual items were skipped.
    ''' </summary>
    Private Function LoadQueueItems() As Boolean

        '---------------------------------------------------------------------------------------
        ' Procedure : LoadQueueItems
        ' DateTime  : 10/26/2016 07:21
        '---------------------------------------------------------------------------------------
        '
        Dim strMessage As String = String.Empty

        ' Declared outside the loop, so the data source type carries over between data jobs. A
        ' path that matches none of the tests below reuses the type chosen for the previous data
        ' job, and Access on the first one.
        Dim enmDataMDBType As FOXEnum.genmDataSourceType = FOXEnum.genmDataSourceType.DATASOURCE_MS_ACCESS_2000_OR_HIGHER
        Dim objJob As CJob = Nothing

        ' Errors jump to Error_Handler, which traces and prints them and then resumes after the
        ' failing statement, so one bad item does not end the loop.
        On Error GoTo Error_Handler

        'if the trace is turned on, then add an Enter Event.
        If mobjDiag IsNot Nothing Then
            ' Tracing happens only when a diagnostics object exists and its trace is on; the same
            ' two-level guard wraps every trace call in this file.
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.DEFAULT_COLOR)
            End If
        End If

        ' Set to False first so every early Exit Function below returns False; only the end of the
        ' loop sets True.
        LoadQueueItems = False

        'Read in all of the Queue Items to run
        Dim objQueueItems As New CQueueItems

        'make sure we're initialized.
        If mobjSession Is Nothing _
            OrElse mobjSession.MgrConfig Is Nothing _
            OrElse mobjSession.QueueItems Is Nothing Then
            Exit Function
        End If

        ' ReadQueueItems fills the local objQueueItems from the manager configuration, with
        ' mobjBots passed along; a failed read stops loading before any item is processed.
        If mobjSession.MgrConfig.ReadQueueItems(objQueueItems, mobjBots) = False Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to read in the Projects from FTManager.mdb.")
                End If
            End If
            Exit Function
        End If

        'Read in all of the Trigger Items
        Dim objTriggerItems As New CTriggerItems

        ' A failed trigger read also ends the queue load with False, even though the queue items
        ' were read successfully.
        If mobjSession.MgrConfig.ReadTriggerItems(objTriggerItems) = False Then
            'if the trace is turned on, then add an Trace Item Event.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to read in the Trigger Items from FTManager.mdb.")
                End If
            End If
            Exit Function
        End If
        Dim objQueueItem As DraroRa.CQueueItem
        ' Items come from the freshly read local collection; each pass builds at most one new
        ' CQueueItem for the session.
        For Each objQueueItem In objQueueItems.Values

            Dim objProject As FOXProject.CProject = Nothing
            ' Cancelled items skip both project opening and the data-job block, so they reach the
            ' CQueueItem constructor with objProject and objDB still Nothing.
            If objQueueItem.QueueItemRunState <> FOXEnum.genmMgrQueueItemRunState.MgrQueueItemRunStateCancelled Then
                objProject = New FOXProject.CProject
                With objProject
                    .ActionsDefs = mobjSession.ActionDefs
                    .BuildDef = mobjBuildDef
                    .Diag = mobjDiag
                    .BotMode = False
                    .LanguageEngine = mobjLanguage
                    .RunSettings = mobjSession.RunSettings
                    .CurrentUser = mobjUsers.CurrentUser
                    ' Each supporting collection is a new instance, so projects loaded for
                    ' different queue items share no variables, connections or stacks.
                    .Variables = New FOXCore.CVariables()
                    .LookupLists = New FOXCore.CLookupLists
                    .FileTemplates = New FOXCore.CFileTemplates()
                    .ExcelConnections = New MibeVik.CExcelConnections
                    .EmulatorConnections = New FOXTechHllapi.CEmulatorConnections
                    .EmulatorDefs = New FOXTechHllapi.CEmulatorDefs
                    ' The emulator connections get the same definitions object the project holds,
                    ' so both work from one set of emulator definitions.
                    .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                    .FTPConnections = New FOXTechFTP.CFtpConnections
                    .Credentials = New FOXCore.CCredentials
                    .PdfConnections = New FOXTechPDF.CPdfConnections
                    .Stack = New FOXProject.CStack
                    .LiveStack = New FOXProject.CStack
                    .RunSettings = New FOXCore.CRunSettings
                    .LoopTrackers = New FOXProject.CLoopTrackers
                    .TestStack = New FOXProject.CStack
                    .Engine_Database = New FOXCore.CEngine_Database
                    .ActionsDefs = New FOXProject.CActionDefs(Nothing)
                    .EmailAccounts = New GalvaTor.CEmailAccounts
                    .SQLConnections = New LandeZa.CSQLConnections
                    .SlackConnections = New FOXTechSlack.CSlackConnections
                    .SpecialItems = New FOXCore.CSpecialItems
                    .LinkedProjects = New FOXProject.CLinkedProjects
                    .NWCConnections = New IxsaZo.CNWCConnections
                    .BuildDef = New FOXCore.CBuildDef
                    .Dirty = New FOXCore.CDirty


                    'set the dirty for all objects to the project level dirty object.
                    'the fire events are hooked to project level handlers.
                    .Variables.Dirty = .Dirty
                    .LookupLists.Dirty = .Dirty
                    .FileTemplates.Dirty = .Dirty
                    .ExcelConnections.Dirty = .Dirty
                    .EmulatorConnections.Dirty = .Dirty
                    .FTPConnections.Dirty = .Dirty
                    .Credentials.Dirty = .Dirty
                    .PdfConnections.Dirty = .Dirty
                    .EmailAccounts.Dirty = .Dirty
                    .NWCConnections.Dirty = .Dirty
                    .LinkedProjects.Dirty = .Dirty
                    .SlackConnections.Dirty = .Dirty
                    .SQLConnections.Dirty = .Dirty

                    ' Each collection receives the project's own Publish object, in the same way
                    ' as Dirty above, so all of them share one publish state.
                    .Variables.Publish = .Publish
                    .LookupLists.Publish = .Publish
                    .FileTemplates.Publish = .Publish
                    .ExcelConnections.Publish = .Publish
                    .EmulatorConnections.Publish = .Publish
                    .FTPConnections.Publish = .Publish
                    .Credentials.Publish = .Publish
                    .PdfConnections.Publish = .Publish
                    .EmailAccounts.Publish = .Publish
                    .NWCConnections.Publish = .Publish
                    .LinkedProjects.Publish = .Publish
                    .SlackConnections.Publish = .Publish
                    .SQLConnections.Publish = .Publish
                    'load the session settings -
                    'bug 3517
                    .SessionSettings = mobjSession.SessionSettings
                    ' ProductName and DemoMode are set before OpenProject, so the project opens
                    ' with these settings in place.
                    .SessionSettings.ProductName = "FoxHub"
                    .SessionSettings.DemoMode = False
                    ' OpenProject opens the botflow at the queue item's project path using the
                    ' form's window handle. A False result means the botflow could not be opened:
                    ' the item gets a cancelled history entry and an alert, and it is removed from
                    ' the configuration.
                    If .OpenProject(Me.Handle, objQueueItem.ProjectPath, , , , True, True, , , , False) = False Then
                        ' The job may no longer exist; JobOrUnknown then builds a substitute, so
                        ' the history entry and the alert still carry the paths.
                        objJob = JobOrUnknown(objQueueItem)
                        CreateCancelledHistoryEntry(objJob, objQueueItem.SourceType)
                        'create and send an Alert
                        strMessage = mobjLanguage.Lang("ALERT_QUEUE_ITEM_MISSING_BOTFLOW", FOXEnum.genmLanguage.English)
                        ' The job name fills ~#1 and the project path fills ~#2. The not-published
                        ' alert below uses the opposite order, so each template must match its own
                        ' substitutions.
                        strMessage = strMessage.Replace("~#1", objJob.JobName)
                        strMessage = strMessage.Replace("~#2", objJob.FullProjectPath)
                        mobjSession.SendAlert(strMessage)
                        ' Only this failure removes the stored queue item; an unpublished botflow
                        ' is skipped below but stays in the configuration.
                        mobjMgrConfig.RemoveQueueItem(objQueueItem)
                        Continue For
                    End If

                    'Check the project out if Licensing is True
                    'also check the status of the publish in the license
                    'only publish projects.
                    If mobjSession.LicenseActivationHelper.BotflowLicenseing AndAlso
                        mobjSession.IsBotFlowPublished(objProject) = False Then
                        ' This branch runs only when botflow licensing is on and the project is
                        ' not published.
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                                      "Botflow " & objQueueItem.ProjectPath & " is not published!")
                            End If
                        End If

                        ' The opened project is closed and released before the item is skipped, so
                        ' no open project is left behind for it.
                        objProject.CloseProject(False, True, False, True)
                        objProject = Nothing

                        objJob = JobOrUnknown(objQueueItem)
                        CreateCancelledHistoryEntry(objJob, objQueueItem.SourceType)

                        'create an Alert
                        strMessage = mobjLanguage.Lang("ALERT_BOTFLOW_NOTPUBLISHED", FOXEnum.genmLanguage.English)
                        ' Here the path fills ~#1 and the job name ~#2, and ~#3 is replaced with
                        ' an empty string so no placeholder remains in the alert.
                        strMessage = strMessage.Replace("~#1", objJob.FullProjectPath)
                        strMessage = strMessage.Replace("~#2", objJob.JobName)
                        strMessage = strMessage.Replace("~#3", "")
                        mobjSession.SendAlert(strMessage)
                        objJob = Nothing

                        'don't stop loading the queue items.
                        Continue For
                    End If
                End With
            End If

            ' Declared per iteration, so non-data jobs and cancelled items always pass Nothing as
            ' the database.
            Dim objDB As FOXCore.CEngine_Database = Nothing
            If objQueueItem.QueueItemRunState <> FOXEnum.genmMgrQueueItemRunState.MgrQueueItemRunStateCancelled Then
                If objQueueItem.JobType = FOXEnum.genmMgrJobType.DataJob Then

                    objDB = New FOXCore.CEngine_Database
                    With objDB
                        .RunSettings = mobjSession.RunSettings
                        .SessionSettings = mobjSession.SessionSettings

                        ' The tests look for the text anywhere in the upper-cased full path, not
                        ' only in the extension, and the first match wins; DBF only counts for a
                        ' path without a "!" table suffix. For example
                        ' "C:\Data\ORDERS.ACCDB" contains only ACCDB, so it opens as Access. MDB
                        ' and ACCDB both map to the same Access type.
                        If InStr(objQueueItem.FullDataPath.ToUpper, "DBF") > 0 AndAlso InStr(objQueueItem.FullDataPath, "!") = 0 Then
                            ' The inner comparisons assign only when the type differs, which has
                            ' the same effect as assigning directly. Example:
                            ' "C:\Data\Sales.dbf!Orders" contains "!", so the DBF test fails; it
                            ' also contains neither MDB nor ACCDB, so the type left from the
                            ' previous data job is used.
                            If enmDataMDBType <> FOXEnum.genmDataSourceType.DATASOURCE_DBF Then
                                enmDataMDBType = FOXEnum.genmDataSourceType.DATASOURCE_DBF
                            End If
                        ElseIf InStr(objQueueItem.FullDataPath.ToUpper, "MDB") > 0 Then
                            If enmDataMDBType <> FOXEnum.genmDataSourceType.DATASOURCE_MS_ACCESS_2000_OR_HIGHER Then
                                enmDataMDBType = FOXEnum.genmDataSourceType.DATASOURCE_MS_ACCESS_2000_OR_HIGHER
                            End If
                        ElseIf InStr(objQueueItem.FullDataPath.ToUpper, "ACCDB") > 0 Then
                            If enmDataMDBType <> FOXEnum.genmDataSourceType.DATASOURCE_MS_ACCESS_2000_OR_HIGHER Then
                                enmDataMDBType = FOXEnum.genmDataSourceType.DATASOURCE_MS_ACCESS_2000_OR_HIGHER
                            End If
                        End If
                        ' GetDatabase reports failure through RunSettings.Error_Action rather than
                        ' a return value, so the flag is checked right after the call.
                        Call .GetDatabase(objQueueItem.FullDataPath, enmDataMDBType, False, True)
                        If mobjSession.RunSettings.Error_Action.ErrorOccurred Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, mobjSession.RunSettings.Error_Action.ExtraErrorInfo, 0, 0, False)
                                    mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, mobjSession.RunSettings.Error_Action.ErrorNum, mobjSession.RunSettings.Error_Action.ErrorDesc, 0, FOXEnum.genmTraceLineColor.ERROR_COLOR)
                                End If
                            End If
                            ' The flag is cleared after tracing, so a later check of Error_Action
                            ' does not pick up this database's failure.
                            mobjSession.RunSettings.Error_Action.ErrorOccurred = False
                        End If

                        ' Yes keeps loading the item with a database that is not open. No, the
                        ' default button, closes the project opened above and skips the item
                        ' entirely.
                        If .IsOpen = False Then
                            If MsgBox("The Data job Database """ & objQueueItem.FullDataPath & """ failed to open. Do you want to load this botflow?",
                                      MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2,
                                      "Warning") = vbYes Then
                            Else
                                If objProject IsNot Nothing Then
                                    objProject.CloseProject(False, True, False, True)
                                    objProject = Nothing
                                End If
                                Continue For
                            End If
                        End If
                    End With
                End If
            End If
            'Create the Queue Item
            Dim objTmpQueueItem As New CQueueItem(objQueueItem.Nickname, objProject, objDB, objQueueItem.BotIDs, mobjBots)
            ' Copies the stored item's identifiers and paths onto the new item. LoadQueueItem
            ' looks up saved state by this QueueItemID, so it must be set before that call.
            With objTmpQueueItem
                .Diag = mobjDiag
                .FullDataPath = objQueueItem.FullDataPath
                .JobType = objQueueItem.JobType
                .QueueItemID = objQueueItem.QueueItemID
                .RunAfterTask = objQueueItem.RunAfterTask
                .JobID = objQueueItem.JobID
                .TriggerFilepath = objQueueItem.TriggerFilepath
            End With
            'Bug: Asked for a UserID when reloading the queue items.
            'Solution: Suppress the messages when loading the queue items from the FTMgr table.
            mblnSuppressMessages = True
            ' Both the form flag and the session flag are raised, and both are cleared after the
            ' call whatever its result.
            mobjSession.SuppressMessages = True
            ' A False result only adds a trace line. Token replacement below still runs for this
            ' item, and also for cancelled items whose project is Nothing.
            If LoadQueueItem(objTmpQueueItem) = False Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                                "The QueueItem " & objQueueItem.Nickname & "FAILED to be Added to the Collection of Queue Items to be Run.")
                    End If
                End If
            End If

            'Bug: Asked for a UserID when reloading the queue items.
            'Solution: Suppress the messages when loading the queue items from the FTMgr table.
            '      which is set above.
            mblnSuppressMessages = False
            mobjSession.SuppressMessages = False
            'modify the values from the Botflow Tokens
            If ucJobView_FTMgr1.ReplaceHubTokenValues(objTmpQueueItem, objProject) = False Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to Replace Hub Token Values")
                    End If
                End If
            End If
        Next

        ' Reached after every item has been processed or skipped.
        LoadQueueItems = True

        On Error Resume Next
        Exit Function

Error_Handler:
        ' Err.Number and Err.Description are captured first, because later calls can reset the Err
        ' object.
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        ' The error is printed whether or not tracing is on.
        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        ' Resume Next returns to the statement after the one that raised the error, so the
        ' function carries on and can still reach its True result.
        Resume Next
    End Function

    ''' <summary>
    ''' The queue item's job or, when the job no longer exists, a substitute job named Unknown built
    ''' from the queue item's paths and type.
    ''' </summary>
    Private Function JobOrUnknown(ByVal objQueueItem As DraroRa.CQueueItem) As DraroRa.CJob
        ' The job is looked up by the queue item's JobID as text. The substitute gets an empty
        ' BotIDs list, so code reading it sees an empty list rather than Nothing.
        JobOrUnknown = mobjSession.Jobs.Job(objQueueItem.JobID.ToString)
        If JobOrUnknown Is Nothing Then
            JobOrUnknown = New DraroRa.CJob
            JobOrUnknown.JobName = "Unknown"
            JobOrUnknown.BotIDs = New List(Of Integer)
            JobOrUnknown.FullProjectPath = objQueueItem.ProjectPath
            JobOrUnknown.FullDatabasePath = objQueueItem.FullDataPath
            JobOrUnknown.JobType = objQueueItem.JobType
        End If
    End Function

    ''' <summary>
    ''' Restores a queue item's saved state from the manager configuration and adds the item to
    ''' mobjQueueItems, keyed by its QueueItemID as text. The item must have a QueueItemID the
    ''' configuration already knows; otherwise it is not added and False is returned. objQueueItem
    ''' is ByRef but is only modified, never replaced.
    ''' </summary>
    Private Function LoadQueueItem(ByRef objQueueItem As DraroRa.CQueueItem) As Boolean
        '---------------------------------------------------------------------------------------
        ' Procedure : LoadQueueItem
        ' DateTime  : 10/19/2016 14:33
        ' Purpose   : Load the Queue Items from the FT Manager table.
        '           : The Queue Items from the Manager need to be re-addded with an QueueItemID
        '           : version so that they can be 'reviewed' on the activity screen.
        '---------------------------------------------------------------------------------------
        '
        Dim status As FOXEnum.genmMgrQueueItemRunState
        ' These locals are passed to QueryExistingQueueItem and then used to initialize the item
        ' and set its source type.
        Dim strStartTime As String = String.Empty
        Dim strLastRunState As String = String.Empty
        Dim blnRetValue As Boolean = False
        Dim objAssignedRecords As CAssignedRecords

        Dim sourcetype As FOXEnum.genmMgrSourceType
        Dim strErrorCode As String = String.Empty
        Dim strErrorText As String = String.Empty

        'Add the Queue Items to the Ordered Dictionary. which holds the collection of QueueItems.
        On Error GoTo Error_Handler

        'if the trace is turned on, then add an Enter Event.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.DEFAULT_COLOR)
            End If
        End If

        ' Any early exit below returns False.
        LoadQueueItem = False

        'make sure we're initialized.
        If mobjSession Is Nothing _
            OrElse mobjSession.MgrConfig Is Nothing _
            OrElse objQueueItem Is Nothing Then
            Exit Function
        End If

        ' An ID unknown to the configuration ends the load here, and the item is left out of
        ' mobjQueueItems.
        If mobjMgrConfig.QueueItemIDExists(objQueueItem.QueueItemID) = False Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                            "Set the 'QueueItemID' -> " & objQueueItem.ToString & " to 0, it will not be added to the ordered dictionary mobjQueueItems.", 0, 0, False)
                End If
            End If
            Exit Function
        Else
            ' A failed query also leaves the item out, so only items whose saved state could be
            ' read are registered.
            If mobjMgrConfig.QueryExistingQueueItem(objQueueItem.QueueItemID, strStartTime, strLastRunState, status, blnRetValue, sourcetype, strErrorCode, strErrorText) = False Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                                "Failed to obtain the Start date or Last run state for existing Queue Item -> " & objQueueItem.QueueItemID)
                    End If
                End If
                Exit Function
            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, _
                                                "SUCCESSFULLY obtained the Start date and Last run state for existing Queue Item -> " & objQueueItem.QueueItemID)
                    End If
                End If
            End If
        End If
        'since we're starting the Manager up clear out and restart all the paused and active.
        If status = FOXEnum.genmMgrQueueItemRunState.MgrQueueItemRunStateRunPaused OrElse
            status = FOXEnum.genmMgrQueueItemRunState.MgrQueueItemRunStateRunningActive Then
            ' Example: an item saved as RunningActive, or as RunPaused, is loaded as Pending and
            ' will be run again; Cancelled and every other state pass through unchanged.
            status = FOXEnum.genmMgrQueueItemRunState.MgrQueueItemRunStatePending
        End If
        'Initialize the Queue Item
        objQueueItem.InitializeExistingQueueItem(strStartTime, strLastRunState, status, strErrorCode, strErrorText)

        'Update the BotIDs in the FTM database.
        If mobjMgrConfig.UpdateQueueItemBots(objQueueItem) = False Then
            ' A failed bot update is only traced; the item still loads.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                          "An error occured updating the Bots for QueueItemID -> " & objQueueItem.QueueItemID.ToString)
                End If
            End If
        End If

        ' mobjQueueItems.HandleQueueItemRunStateChanged receives this item's run-state changes
        ' from here on.
        AddHandler objQueueItem.QueueItemRunStateChanged, AddressOf mobjQueueItems.HandleQueueItemRunStateChanged

        If objQueueItem.JobType = FOXEnum.genmMgrJobType.DataJob Then
            'check the assigned Record dictionary for an assigned record by QueueItemID
            objAssignedRecords = mobjQueueItems.AssignedRecordsDictionary.AssignedRecords(objQueueItem.QueueItemID)

            If objAssignedRecords Is Nothing Then
                objAssignedRecords = New CAssignedRecords
                objAssignedRecords.Diag = mobjDiag
                objAssignedRecords.ConfigPath = mobjQueueItems.AssignedRecordsDictionary.ConfigPath
                mobjQueueItems.AssignedRecordsDictionary.Add(objQueueItem.QueueItemID, objAssignedRecords)
            End If

            objQueueItem.AssignedRecords = objAssignedRecords
        End If
        objQueueItem.SourceType = sourcetype
        ' The collection key is the QueueItemID converted to text, the same form used for lookups
        ' by ID string.
        mobjQueueItems.Add(objQueueItem.QueueItemID.ToString, objQueueItem)
        LoadQueueItem = True

        On Error Resume Next
        Exit Function

Error_Handler:
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the schedule items directly into the session's ScheduleItems collection. Returns False
    ''' when the session is not set up or the read fails, and True otherwise.
    ''' </summary>
    Private Function LoadScheduleItems() As Boolean
        '---------------------------------------------------------------------------------------
        ' Procedure : LoadScheduleItems
        ' DateTime  : 03/05/2015 11:02
        ' Purpose   : This is where the whole database is hit to loaded evverything up.
        '---------------------------------------------------------------------------------------
        '
        Dim strMessage As String = String.Empty

        On Error GoTo Error_Handler

        'if the trace is turned on, then add an Enter Event.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.DEFAULT_COLOR)
            End If
        End If

        LoadScheduleItems = False

        'make sure we're initialized.
        If mobjSession Is Nothing _
            OrElse mobjSession.MgrConfig Is Nothing _
            OrElse mobjSession.ScheduleItems Is Nothing Then
            Exit Function
        End If
        ' Unlike the queue and trigger loads, no temporary collection is used; the session
        ' collection itself is passed to the read.
        If Not mobjSession.MgrConfig.ReadScheduleItems(mobjSession.ScheduleItems) Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to read in the Projects from FTManager.mdb.")
                End If
            End If
            Exit Function
        End If

        LoadScheduleItems = True

        On Error Resume Next
        Exit Function

Error_Handler:
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Reads all trigger items into a temporary collection, then copies each one into the session's
    ''' TriggerItems, keyed by TriggerItemID. Enabled triggers are reset to Pending, wired to the
    ''' trigger view's run-jobs handler and announced with an added event. Disabled ones are stored
    ''' with no handler attached here and no event raised.
    ''' </summary>
    Private Function LoadTriggerItems() As Boolean
        '---------------------------------------------------------------------------------------
        ' Procedure : LoadTriggerItems
        ' DateTime  : 03/05/2015 11:02
        ' Purpose   : This is where the whole database is hit to loaded evverything up.
        '---------------------------------------------------------------------------------------
        '
        On Error GoTo Error_Handler

        'if the trace is turned on, then add an Enter Event.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.DEFAULT_COLOR)
            End If
        End If
        LoadTriggerItems = False

        Dim objTriggerItems As New CTriggerItems

        'make sure we're initialized.
        If mobjSession Is Nothing _
            OrElse mobjSession.MgrConfig Is Nothing _
            OrElse mobjSession.TriggerItems Is Nothing Then
            Exit Function
        End If

        ' A failed read returns False with nothing added to the session.
        If mobjSession.MgrConfig.ReadTriggerItems(objTriggerItems) = False Then
            'if the trace is turned on, then add an Trace Item Event.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to read in the Trigger Items from FTManager.mdb.")
                End If
            End If
            Exit Function
        Else
            'add the triggers to the mobjTriggerItems
            For Each objTriggerItem As CTriggerItem In objTriggerItems.Values
                ' Example: with two triggers, one of them disabled, both end up in TriggerItems,
                ' but RaiseEvent_AddedTriggerItem runs only once, for the enabled one.
                If objTriggerItem.Disabled = True Then
                    mobjSession.TriggerItems.Add(objTriggerItem.TriggerItemID, objTriggerItem)
                Else
                    objTriggerItem.TriggerItemRunState = FOXEnum.genmTriggerItemRunState.TriggerItemRunStatePending
                    AddHandler objTriggerItem.RunTriggerItemJobs, AddressOf ucTriggerView_FTMgr1.HandleTriggerItemRunJobs
                    mobjSession.TriggerItems.Add(objTriggerItem.TriggerItemID, objTriggerItem)
                    mobjSession.TriggerItems.RaiseEvent_AddedTriggerItem()
                End If
            Next
            ' An empty read also reaches here and returns True with nothing added.
            LoadTriggerItems = True
        End If

        On Error Resume Next
        Exit Function

Error_Handler:
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        Resume Next
    End Function

#End Region


#Region "Lock / Logout"

    ''' <summary>
    ''' Locks the hub without stopping its activity. It saves preferences, sets the lock flag, shows
    ''' the splash panel with the login form, updates the status label and locks the
    ''' session-dependent diagnostic tools.
    ''' </summary>
    Private Sub DoCmd_LockHub()
        On Error GoTo Error_Handler

        mobjSession.CurrentUser.FTOPrefs.WriteAllPrefs()

        ' The three flags work as one state. Locking sets only mblnHubLocked; DoCmd_LogOut sets
        ' only mblnLoggedOut while it stops activity, and only mblnLoggedOutComplete once it is
        ' done.
        mblnHubLocked = True
        mblnLoggedOut = False
        mblnLoggedOutComplete = False

        With pnlSplash
            .Visible = True
            .Enabled = True
        End With

        ' The current startup step is copied into mvenmLockHubStep before the login step is shown.
        mvenmLockHubStep = mvenmStartupStep
        Call ShowStep(FOXEnum.genmManagerStartupStep.GetLoginInfo)

        'grab the db path from the session
        Dim strSecurityDBPath As String = mobjSession.Core.AppSecurity.DatabasePath

        ' True only when the session's authentication method is Windows; IIf returns an Object
        ' here, which is converted to Boolean on assignment.
        Dim blnAuthWindows As Boolean = IIf(mobjSession.Globals.AuthMethod = FOXEnum.genmAuthenticationMethods.authWindows, True, False)

        'set up jus the login infromation.
        Dim intRecoverDays As Integer = 0
        Dim strRecoveryEmailAddress As String = ""
        ' The recovery days and e-mail address are passed in as zero and an empty string.
        Call ShowLoginForm(strSecurityDBPath, blnAuthWindows, intRecoverDays, strRecoveryEmailAddress)

        lblStartupStatus.Font = New System.Drawing.Font("Segoe UI", 13, FontStyle.Regular)
        ' ~#1 in the logged-on message is replaced with the current user's name, read after the
        ' login form has run.
        lblStartupStatus.Text = mobjSession.Lang("LBLSTARTUPSTATUS_LOGGEDON_MSG").Replace("~#1", mobjSession.CurrentUser.UserName)

        lblStartupStatus.Enabled = True
        lblStartupStatus.Visible = True
        lblStartupStatus.BringToFront()

        Call LockSessionDependentDiagTools(True)
        On Error Resume Next

        Exit Sub

Error_Handler:
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Logs the user out in two stages. First, with mblnLoggedOut set, the login form is shown and
    ''' hub activity is stopped. Then the flags switch to the completed state, and if
    ''' mobjStartupMsg_Login exists the login form is shown again and the status text is cleared.
    ''' </summary>
    Private Sub DoCmd_LogOut()
        On Error GoTo Error_Handler

        mobjSession.CurrentUser.FTOPrefs.WriteAllPrefs()
        mblnLoggedOut = True
        mblnLoggedOutComplete = False
        mblnHubLocked = False

        With pnlSplash
            .Visible = True
            .Enabled = True
        End With

        Call ShowStep(FOXEnum.genmManagerStartupStep.GetLoginInfo)

        'grab the db path from the session
        Dim strSecurityDBPath As String = mobjSession.Core.AppSecurity.DatabasePath

        Dim blnAuthWindows As Boolean = IIf(mobjSession.Globals.AuthMethod = FOXEnum.genmAuthenticationMethods.authWindows, True, False)

        'set up jus the login infromation.
        Dim intRecoverDays As Integer = 0
        Dim strRecoveryEmailAddress As String = ""
        Call ShowLoginForm(strSecurityDBPath, blnAuthWindows, intRecoverDays, strRecoveryEmailAddress)

        lblStartupStatus.Font = New System.Drawing.Font("Segoe UI", 13, FontStyle.Regular)
        ' The wait message is set before StopHubActivity runs, so it stays on screen while
        ' activity stops.
        lblStartupStatus.Text = mobjSession.Lang("LBLSTARTUPSTATUS_PLEASEWAITFORACTTOEND", FOXEnum.genmLanguage.English)
        lblStartupStatus.BringToFront()

        Call LockSessionDependentDiagTools(True)

        ' Hub activity is stopped only after the login form has been shown and the diagnostic
        ' tools locked.
        Call StopHubActivity()

        mblnHubLocked = False
        mblnLoggedOut = False
        mblnLoggedOutComplete = True

        ' The login sequence is repeated only when the startup login message object exists.
        If IsNothing(mobjStartupMsg_Login) = False Then
            Call ShowStep(FOXEnum.genmManagerStartupStep.GetLoginInfo)

            'grab the db path from the session
            strSecurityDBPath = mobjSession.Core.AppSecurity.DatabasePath

            blnAuthWindows = IIf(mobjSession.Globals.AuthMethod = FOXEnum.genmAuthenticationMethods.authWindows, True, False)

            'set up jus the login infromation.
            intRecoverDays = 0
            strRecoveryEmailAddress = ""
            Call ShowLoginForm(strSecurityDBPath, blnAuthWindows, intRecoverDays, strRecoveryEmailAddress)

            ' The wait message is cleared once the second login has run.
            lblStartupStatus.Text = ""
            Call LockSessionDependentDiagTools(True)
        End If

        On Error Resume Next

        Exit Sub

Error_Handler:
        Dim ErrNum As Integer = Err.Number
        Dim ErrDescription As String = Err.Description

        'if the trace is turned on then add an Error Event
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
            End If
        End If

        modDiag.MyPrintErr(MethodBase.GetCurrentMethod(), ErrNum, ErrDescription)
        Resume Next
    End Sub

#End Region

End Class
