' Takes the job IDs attached to a trigger item and resolves each one to a session job. It checks
' that the job's project file exists and, for workflow jobs, that its database is valid, then
' opens the project into a newly wired CProject and hands it to the job view's run queue. A
' rejected job gets a cancelled history entry and an alert sent through the session. Accepted jobs
' are queued in the order of the trigger's key collection while a form-level lock is held. The
' other members show the live diagnostic, notify, preference and image editor forms, and size the
' toolbar, main panel, navigation bar and active view for each screen. Every method sends errors
' to MyPrintErr, resumes at the next statement and finishes through its ExitRtn cleanup.
Imports System.Threading
Imports ValleMex
Imports FOXControls
Imports FOXControls.frmImageEditor
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject
Imports FOXSession
Imports DraroRa

Partial Public Class frmManager
    Inherits Form

#Region "Class Variables.."
    ''' <summary>
    ''' Lock object held by DoCmd_RunTriggerJobs for its whole job loop. If two threads fire
    ''' triggers at the same time, their jobs are looked up and queued one call after the other
    ''' rather than interleaved.
    ''' </summary>
    Private ReadOnly mobjRunTriggerJobsLock As New Object
#End Region

#Region "Controls.."

#End Region

#Region "Methods.."

    ''' <summary>
    ''' Queues every runnable job of one trigger item. A job that cannot run is skipped with a
    ''' history entry and an alert, and the loop moves on to the next ID. A failed AddQueueItem ends
    ''' the whole call, so any job IDs after it are not queued.
    ''' </summary>
    Private Sub DoCmd_RunTriggerJobs(ByRef objTriggerItem As CTriggerItem)
        ' Captured once so every trace line from this call carries the caller's thread ID, even
        ' though part of the work is marshalled to the UI thread through Invoke.
        Dim intCurrentThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim objJob As CJob = Nothing
        Dim strJobID As String = String.Empty
        Dim intCount As Integer = 0
        Dim syncObject As Object = mobjRunTriggerJobsLock
        Dim delegateGetDB As Func(Of String, genmDataSourceType, CEngine_Database) = Nothing
        Dim objEngine_Database As CEngine_Database = Nothing
        Dim blnRunAfterTask As Boolean = False
        Dim intJobID As Integer = 0
        Dim strMsg As String = String.Empty


        ' With Resume Next in ErrorRtn, a runtime error is logged and execution continues at the
        ' following statement, so one bad job does not abandon the loop or leave the SyncLock
        ' early.
        On Error GoTo ErrorRtn

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Info, -1)
            End If
        End If

        ' Null or empty input is not an error: the method traces the reason and jumps straight to
        ' the cleanup in ExitRtn.
        If objTriggerItem Is Nothing OrElse objTriggerItem.JobIDs Is Nothing OrElse objTriggerItem.JobIDs.Count = 0 Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Either objTriggerItem is NOTHING or the count -> 0 Exit!", 0, 0, True, genmTraceLineColor.Error, True, False, -1)
                End If
            End If
            GoTo ExitRtn
        End If
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Running " & objTriggerItem.JobIDs.Count.ToString & " Jobs", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
            End If
        End If
        ' The lock is taken only after the early-exit checks, so an empty trigger never blocks
        ' other callers.
        SyncLock syncObject
            With objTriggerItem.JobIDs
                ' Iterates the keys of JobIDs; the values are not read here.
                For Each intJobID In objTriggerItem.JobIDs.Keys

                    ' Reset for each key so a miss is not hidden by the job found for the previous
                    ' key.
                    objJob = Nothing
                    ' Linear scan of the session's job dictionary with no early exit. If several
                    ' keys convert to the same integer, the last matching entry wins. For example,
                    ' with entries keyed 3, 5 and 9 and intJobID = 5, objJob ends up holding the
                    ' job stored under 5.
                    For Each ctrDict As DictionaryEntry In mobjSession.Jobs
                        If CInt(ctrDict.Key) = intJobID Then
                            objJob = DirectCast(ctrDict.Value, CJob)
                        End If
                    Next

                    ' An ID with no matching session job is traced and skipped. It produces no
                    ' history entry or alert and does not raise intCount.
                    If objJob Is Nothing Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Failed to get a reference to the job Object with ID -> " & intJobID.ToString & " Exit!", 0, 0, True, genmTraceLineColor.Error, True, False, -1)
                            End If
                        End If
                    Else
                        ' Counts only jobs that were found, so the final trace reports jobs
                        ' attempted rather than jobs queued.
                        intCount += 1

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "(" & intCount.ToString & ") Run Job -> [" & objJob.JobName & "]", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                            End If
                        End If

                        ' Refreshes the project-file flag from disk on every run. IsValidDatabase
                        ' is not recomputed here and is used exactly as the job already holds it.
                        objJob.IsValidJobProject = mobjSession.FTWin32Helper.FileExists(objJob.FullProjectPath, True, False)
                        ' Workflow jobs need both a project file and a valid database. Every other
                        ' job type is checked only for its project file.
                        If objJob.JobType = genmMgrJobType.workflow Then
                            ' An empty Then branch: when both checks pass, execution simply falls
                            ' through to opening the project.
                            If objJob.IsValidJobProject AndAlso objJob.IsValidDatabase Then

                            Else
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Job " & objJob.JobName & " Project is valid = " & objJob.IsValidJobProject.ToString & " Database is Valid = " & objJob.IsValidDatabase.ToString & ". This resulted in the Job NOT being added to the run Queue!", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                    End If
                                End If
                                'Create new History Queue item with warning.
                                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Trigger, Nothing)
                                ' Builds the alert from the English text for this key. ~#1 is
                                ' replaced with the trigger name and ~#2 with the project path
                                ' before the alert is sent through the session.
                                strMsg = mobjLanguage.Lang("ALERT_TRIGGER_ITEM_MISSING_BOTFLOW", genmLanguage.English)
                                strMsg = strMsg.Replace("~#1", objTriggerItem.TriggerItemName)
                                strMsg = strMsg.Replace("~#2", objJob.FullProjectPath)
                                mobjSession.SendAlert(strMsg)
                                ' Skips to the next job ID; blnRunAfterTask has not been touched
                                ' yet for this job.
                                Continue For
                            End If
                        Else

                            ' Non-workflow jobs reach the same rejection path as above, but only
                            ' when the project file is missing.
                            If Not objJob.IsValidJobProject Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Job " & objJob.JobName & " Project is valid = " & objJob.IsValidJobProject.ToString & " Database is Valid = " & objJob.IsValidDatabase.ToString & ". This resulted in the Job NOT being added to the run Queue!", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                    End If
                                End If
                                'Create new History Queue item with warning.
                                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Trigger, Nothing)
                                strMsg = mobjLanguage.Lang("ALERT_TRIGGER_ITEM_MISSING_BOTFLOW", genmLanguage.English)
                                strMsg = strMsg.Replace("~#1", objTriggerItem.TriggerItemName)
                                strMsg = strMsg.Replace("~#2", objJob.FullProjectPath)
                                mobjSession.SendAlert(strMsg)
                                Continue For
                            End If
                        End If


                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Bef -> OpenProject(" & objJob.FullProjectPath & ") for Job(" & objJob.JobID & ")", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                            End If
                        End If
                        ' A new CProject is built for each queued job, so concurrent runs of the
                        ' same botflow do not share variables, connections or stacks.
                        Dim objProject As New CProject
                        ' The session values assigned at the top of this block are followed by
                        ' fresh instances for ActionsDefs, RunSettings and BuildDef further down.
                        ' What the project holds after this block is the later assignment.
                        With objProject
                            .ActionsDefs = mobjSession.ActionDefs
                            .BuildDef = mobjSession.BuildDef
                            .Diag = mobjDiag
                            .BotMode = False
                            .LanguageEngine = mobjSession.LanguageEngine
                            .RunSettings = mobjSession.RunSettings
                            .CurrentUser = mobjSession.CurrentUser
                            .Variables = New CVariables
                            .LookupLists = New CLookupLists
                            .FileTemplates = New CFileTemplates
                            .ExcelConnections = New MibeVik.CExcelConnections
                            .EmulatorConnections = New FOXTechHllapi.CEmulatorConnections
                            .EmulatorDefs = New FOXTechHllapi.CEmulatorDefs
                            ' Links the new emulator connections to the emulator definitions
                            ' created just above, before any project content is loaded.
                            .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                            .FTPConnections = New FOXTechFTP.CFtpConnections
                            .Credentials = New CCredentials
                            .PdfConnections = New FOXTechPDF.CPdfConnections
                            .Stack = New CStack
                            .LiveStack = New CStack
                            .RunSettings = New CRunSettings
                            .LoopTrackers = New CLoopTrackers
                            .TestStack = New CStack
                            .Engine_Database = New CEngine_Database
                            .ActionsDefs = New CActionDefs(Nothing)
                            .EmailAccounts = New GalvaTor.CEmailAccounts
                            .SQLConnections = New LandeZa.CSQLConnections
                            .SlackConnections = New FOXTechSlack.CSlackConnections
                            .SpecialItems = New CSpecialItems
                            .LinkedProjects = New CLinkedProjects
                            .NWCConnections = New IxsaZo.CNWCConnections
                            .BuildDef = New CBuildDef
                            ' The single CDirty created here is handed to every collection below,
                            ' so they all report changes through the same object.
                            .Dirty = New CDirty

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
                            ' Each collection is given the project's own Publish value as it
                            ' stands before OpenProject runs.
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

                            ' Session settings are attached to the project and then given this
                            ' product name, with demo mode turned off, before the project file is
                            ' opened.
                            .SessionSettings = mobjSession.SessionSettings
                            .SessionSettings.ProductName = "FoxHub"
                            .SessionSettings.DemoMode = False

                            ' A project that fails to open is handled like a missing file: a
                            ' cancelled history entry, the missing-botflow alert, and a skip to
                            ' the next job.
                            If .OpenProject(IntPtr.Zero, objJob.FullProjectPath, True, False, False, True, True, False, False, True, False) = False Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Aft -> OpenProject(" & objJob.FullProjectPath & ") for Job(" & objJob.JobID & ") -> Failed", 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                    End If
                                End If

                                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Trigger, Nothing)
                                strMsg = mobjLanguage.Lang("ALERT_TRIGGER_ITEM_MISSING_BOTFLOW", genmLanguage.English)
                                strMsg = strMsg.Replace("~#1", objTriggerItem.TriggerItemName)
                                strMsg = strMsg.Replace("~#2", objJob.FullProjectPath)
                                mobjSession.SendAlert(strMsg)
                                Continue For
                            End If

                            ' The published check runs only when botflow licensing is enabled. An
                            ' unpublished project is closed and released before its history entry
                            ' and alert, so it is never queued.
                            If mobjSession.LicenseActivationHelper.BotflowLicenseing Then
                                If mobjSession.IsBotFlowPublished(objProject) = False Then
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Botflow " & objJob.FullProjectPath & " is not published!", 0, 0, True, genmTraceLineColor.Info, True, False, -1)
                                        End If
                                    End If
                                    ' Closing here releases the project that was just opened;
                                    ' objProject is then cleared and the loop moves on.
                                    objProject.CloseProject(False, True, False, True, True)
                                    objProject = Nothing

                                    CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Trigger, Nothing)
                                    strMsg = mobjLanguage.Lang("ALERT_BOTFLOW_NOTPUBLISHED", genmLanguage.English)
                                    strMsg = strMsg.Replace("~#1", objJob.FullProjectPath)
                                    strMsg = strMsg.Replace("~#2", objJob.JobName)
                                    strMsg = strMsg.Replace("~#3", "Trigger")
                                    mobjSession.SendAlert(strMsg)
                                    Continue For
                                End If
                            End If


                            ' Check to see if we add an "After" task.
                            If objProject IsNot Nothing AndAlso objProject.AfterTask IsNot Nothing Then
                                ' This flag is passed to AddQueueItem. It is cleared once the
                                ' queue item carrying it has been added or the job is skipped.
                                blnRunAfterTask = True
                                ' The flag is set only for projects that define an AfterTask, and
                                ' it is passed into AddQueueItem for this job.
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Job(" & objJob.JobID & ", " & objJob.JobName & ") Project '" & objJob.FullProjectPath & "' has an 'After Task' blnRunAfterTask -> " & blnRunAfterTask.ToString, 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                    End If
                                End If
                            End If

                            ' Any StartupTaskID other than -1 or -2 is looked up by TaskId across
                            ' all task groups. Exit For leaves only the inner task loop, so later
                            ' groups are still searched. If two groups both hold, say, TaskId 7,
                            ' SetStartupTask is called for each match and the last one stays in
                            ' effect.
                            If Not objJob.StartupTaskID = -2 AndAlso Not objJob.StartupTaskID = -1 Then
                                'Need to set the correct startup obj for the thread
                                For Each objGrp As CTaskGroup In objProject.TaskGroups
                                    For Each objTask As CTask In objGrp.Tasks
                                        If objTask.TaskId = objJob.StartupTaskID Then
                                            ' Selects the startup task by name rather than by ID,
                                            ' passing False for every option flag.
                                            objProject.SetStartupTask(objTask.TaskName, False, False, False, False) 'NEVER TURN ON DIAG IN HERE!!!!
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                        End With

                        ' Cleared for every job, so non-workflow jobs reach AddQueueItem with no
                        ' database and never carry the previous job's engine.
                        objEngine_Database = Nothing
                        ' Add item to run queue. (Once the Queue detects new Items, it will trigger Thread to run project)
                        If objJob.JobType = genmMgrJobType.workflow Then
                            ' Invoke the function on the UI thread and get the result
                            If Me.InvokeRequired Then
                                ' GetDatabase lives on a control. When this runs on a worker
                                ' thread, Invoke runs it on the UI thread and blocks until it
                                ' returns the engine.
                                delegateGetDB = AddressOf Me.ucTriggerView_FTMgr1.GetDatabase
                                ' The Func delegate fixes the argument order: database path first,
                                ' then source database type. The boxed result is cast back to
                                ' CEngine_Database.
                                objEngine_Database = CType(Me.Invoke(delegateGetDB, objJob.FullDatabasePath, objJob.SourceDatabaseType), CEngine_Database)
                            Else
                                objEngine_Database = ucTriggerView_FTMgr1.GetDatabase(objJob.FullDatabasePath, objJob.SourceDatabaseType)
                            End If
                            ' A workflow job without a loaded database is dropped quietly, with a
                            ' trace only: no history entry or alert. Its opened project is closed
                            ' before the next job.
                            If objEngine_Database Is Nothing Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Database FAILED TO load Job name -> " & objJob.JobName, 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                    End If
                                End If
                                ' Cleared so a pending after-task request from this skipped job
                                ' cannot leak into the next job's AddQueueItem call.
                                blnRunAfterTask = False
                                objProject.CloseProject(False, True, False, True, True)
                                objProject = Nothing
                                Continue For
                            End If
                        End If

                        ' Hands the job, its database (or Nothing), the prepared project, the
                        ' after-task flag and the trigger item to the queue, with Trigger as the
                        ' source type. Per the existing comment, the queue starts the run thread
                        ' once it sees the new item.
                        If ucJobView_FTMgr1.AddQueueItem(objJob, objEngine_Database, objProject, 0, False, False, blnRunAfterTask, genmMgrSourceType.Trigger, objTriggerItem, Nothing) = False Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "FAILED to add the QueueItem '" & objJob.JobName & "' to mobjQueueItems! ", 0, 0, True, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                End If
                            End If
                            objProject.CloseProject(False, True, False, True, True)
                            objProject = Nothing
                            ' Leaves the loop and the SyncLock entirely, so the job IDs after this
                            ' one are not processed in this call.
                            GoTo ExitRtn
                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "SUCCESSFULLY added QueueItem '" & objJob.JobName & "' to mobjQueueItems! ", 0, 0, True, genmTraceLineColor.Info, True, False, intCurrentThreadID)
                                End If
                            End If
                            ' Cleared after a successful add so the flag applies only to the job
                            ' that requested it.
                            blnRunAfterTask = False ' we already added it
                        End If

                    End If
                Next
            End With
        End SyncLock

        ' Reports the number of jobs found next to the total count of mobjQueueItems, which may
        ' also include items queued earlier.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "Aft Running  " & intCount.ToString & " Jobs mobjQueueItems.Count -> " & mobjQueueItems.Count.ToString, 0, 0, False, genmTraceLineColor.Info, True, False, intCurrentThreadID)
            End If
        End If
' Cleanup runs under Resume Next so a failure here cannot loop back into ErrorRtn.
ExitRtn:
        On Error Resume Next
        objJob = Nothing
        If delegateGetDB IsNot Nothing Then
            delegateGetDB = Nothing
        End If
        ' Clears only the local alias; mobjRunTriggerJobsLock itself is unchanged and stays usable
        ' for later calls.
        If syncObject IsNot Nothing Then
            syncObject = Nothing
        End If
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Info, -1)
            End If
        End If
        Exit Sub

' Logs the error and resumes at the statement after the one that failed, which lets the loop carry
' on with the remaining steps.
ErrorRtn:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates the live diagnostic viewer on first use and reuses it afterwards. Each call links it
    ''' to the running view and refreshes its diagnostic reference.
    ''' </summary>
    Private Sub DoCmd_ShowLiveDiagForm()
        Dim objEngine_Database As CEngine_Database = Nothing
        On Error GoTo ErrorRtn
        ' The form is kept in a field, so closing and reopening it goes through this one instance
        ' while the field is set.
        If Me.mobjLiveDiagForm Is Nothing Then
            Me.mobjLiveDiagForm = New frmDiag_FoxBotViewer(mobjSession, mobjServiceClient)
        End If
        ' The running view is given the form every time, even when it was already created, so both
        ' always point at the same viewer.
        ucRunningView_FTMgr1.DiagForm = mobjLiveDiagForm

        With mobjLiveDiagForm
            ' A data engine is created only when the form has none, so an engine assigned earlier
            ' is kept.
            If .DataEngine Is Nothing Then
                objEngine_Database = New CEngine_Database
                .DataEngine = objEngine_Database
            End If
            .Diag = mobjDiag

            ' Shows the form modeless with this form as owner, and fills the grid only when it was
            ' hidden. Calling this while the form is already visible just refreshes Diag.
            If .Visible = False Then
                .Show(Me)
                .PopulateGridWithRunningProjects()
            End If
        End With
ExitRtn:
        On Error Resume Next
        objEngine_Database = Nothing
        Exit Sub

ErrorRtn:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Same create-once pattern as the live diagnostic form, but the notify form is not linked to a
    ''' view and no grid is filled.
    ''' </summary>
    Private Sub DoCmd_ShowNotifyForm()
        Dim objEngine_Database As CEngine_Database = Nothing
        On Error GoTo ErrorRtn
        ' Created lazily with the session and service client, and reused on later calls while the
        ' field is set.
        If Me.mobjNotifyForm Is Nothing Then
            Me.mobjNotifyForm = New frmFoxBot_Diag(mobjSession, mobjServiceClient)
        End If

        With mobjNotifyForm
            If .DataEngine Is Nothing Then
                objEngine_Database = New CEngine_Database
                .DataEngine = objEngine_Database
            End If
            .Diag = mobjDiag

            If .Visible = False Then
                .Show(Me)
            End If
        End With

ExitRtn:
        On Error Resume Next
        objEngine_Database = Nothing
        Exit Sub

ErrorRtn:
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Opens the preferences dialog modally and disposes it afterwards. A form shown with
    ''' ShowDialog is not disposed when it closes, so ExitRtn does it.
    ''' </summary>
    Private Sub DoCmd_ShowManagerPrefs()
        Dim objColorPickerForm As frmManagerPreferences = Nothing
        Dim intErrNum As Integer
        Dim strErrDesc As String
        On Error GoTo ErrorRtn
        ' Without a session there is nothing to edit, so the dialog is never created.
        If mobjSession Is Nothing Then GoTo ExitRtn
        objColorPickerForm = New frmManagerPreferences
        With objColorPickerForm
            .Session = mobjSession
            ' Blocks until the dialog closes; ParentForm is passed as the owner.
            .ShowDialog(Me.ParentForm)
        End With
ExitRtn:
        On Error Resume Next
        If objColorPickerForm IsNot Nothing Then
            objColorPickerForm.Dispose()
            objColorPickerForm = Nothing
        End If
        Exit Sub

' The error number and text are copied first so that both the trace entry and MyPrintErr receive
' the same values.
ErrorRtn:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc, 0, genmTraceLineColor.Error, -1)
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Builds a new image editor for each call in spray mode, shows it modally and disposes it on
    ''' the way out.
    ''' </summary>
    Private Sub DoCmd_ShowPhotoEditorForm()
        On Error GoTo ErrorRtn
        ' Assigned to a field rather than a local, so the editor is reachable through the form
        ' while the dialog is open; it is cleared again in ExitRtn.
        mobjPhotoEditorForm = New frmImageEditor
        With mobjPhotoEditorForm
            .ControlCore = mobjSession
            .TargetImages = mobjSession.Target_Images
            .Win32Helper = mobjSessionStarter.FTWin32Helper
            .CurrentUser = mobjUsers.CurrentUser
            .ParentHandle = Me.Handle
            .Mode = menmImageEditorMode.Spray
            ' Points the session's target images at the editor's picture box before the dialog
            ' opens, so they can draw into it while it is shown.
            mobjSession.Target_Images.PhotoEditorPictureBox = mobjPhotoEditorForm.MyPicturebox
            .ShowDialog(Me)
        End With
' Runs after the dialog returns, or after an error and Resume Next, so the editor is always
' disposed and the field cleared.
ExitRtn:
        On Error Resume Next
        If mobjPhotoEditorForm IsNot Nothing Then
            mobjPhotoEditorForm.Dispose()
            mobjPhotoEditorForm = Nothing
        End If
        Exit Sub
ErrorRtn:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc, 0, genmTraceLineColor.Error, -1)
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Stacks the toolbar, main panel, navigation bar and queue item view, then pins the run
    ''' controls strip to the bottom of the main panel.
    ''' </summary>
    Private Sub DoResize_QueueItem()
        Dim intTop As Integer = 0
        On Error GoTo ErrorRtn
        ' Layout is suspended for all the SetBounds calls and resumed in ExitRtn, which is reached
        ' even after an error because of Resume Next.
        SuspendLayout()
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        ' Everything below the toolbar starts at its bottom edge. With pnlMaster at 800x600 and a
        ' StandardHeight of 30, intTop is 30 and pnlMain gets (0, 30, 800, 570).
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With Me.ucMainNavBar1
            ' intTop is subtracted again inside pnlMain's own coordinates. In the 800x600 example,
            ' the nav bar is 540 high and leaves a 30-pixel band at the bottom.
            .Height = pnlMain.Height - intTop
        End With
        With Me.ucQueueItemView_FTMgr1
            ' The view starts at the nav bar's right edge, takes the rest of the client width, and
            ' stops intTop above the bottom, level with the run controls strip.
            .SetBounds(Me.ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - Me.ucMainNavBar1.Width, (pnlMain.ClientRectangle.Height - intTop))
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            ' The strip sits at pnlMain.Height minus StandardHeight (570 - 30 = 540 in the
            ' example) with the toolbar's height. BringToFront keeps it above the view when the
            ' two overlap.
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
' ResumeLayout is here so it runs on both the normal path and the error path.
ExitRtn:
        On Error Resume Next
        ResumeLayout()
        Exit Sub
ErrorRtn:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Same layout as DoResize_QueueItem, with the bot view filling the area to the right of the
    ''' nav bar.
    ''' </summary>
    Private Sub DoResize_BotView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorRtn
        SuspendLayout()
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With Me.ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With Me.ucBotView_FTMgr1
            .SetBounds(Me.ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - Me.ucMainNavBar1.Width, (pnlMain.ClientRectangle.Height - intTop))
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
ExitRtn:
        On Error Resume Next
        ResumeLayout()
        Exit Sub
ErrorRtn:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Same layout as DoResize_QueueItem, with the credential view filling the area to the right of
    ''' the nav bar.
    ''' </summary>
    Private Sub DoResize_CredentialView()
        Dim intTop As Integer = 0
        On Error GoTo ErrorRtn
        SuspendLayout()
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        intTop = tbrMain.Bottom
        With pnlMain
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
        With Me.ucMainNavBar1
            .Height = pnlMain.Height - intTop
        End With
        With Me.ucCredentialView_FTMgr1
            .SetBounds(Me.ucMainNavBar1.Right, 0, pnlMain.ClientRectangle.Width - Me.ucMainNavBar1.Width, (pnlMain.ClientRectangle.Height - intTop))
        End With
        With pnlRunControls
            .BackColor = Color.Black
            .BringToFront()
            .SetBounds(0, pnlMain.Height - tbrMain.StandardHeight, pnlMain.Width, tbrMain.StandardHeight)
        End With
ExitRtn:
        On Error Resume Next
        ResumeLayout()
        Exit Sub
ErrorRtn:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' The dashboard screen uses only the toolbar and one panel below it: no navigation bar and no
    ''' run controls strip.
    ''' </summary>
    Private Sub DoResize_Dashboard()
        Dim intTop As Integer = 0
        On Error GoTo ErrorRtn
        SuspendLayout()
        With tbrMain
            .SetBounds(0, 0, pnlMaster.Width, .StandardHeight)
        End With
        ' With pnlMaster at 800x600 and a toolbar bottom of 30, the dashboard is set to (0, 30,
        ' 800, 570).
        With pnlDashboard
            intTop = tbrMain.Bottom
            .SetBounds(0, intTop, pnlMaster.Width, pnlMaster.Height - intTop)
        End With
ExitRtn:
        On Error Resume Next
        ResumeLayout()
        Exit Sub
ErrorRtn:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
#End Region


End Class
