' Command handlers of the manager form: deleting a queue item, queuing a job fired by a schedule,
' changing the user's password, and controlling the diagnostic trace. DeleteQueueItem releases the
' bots a queue item holds, writes a history entry, closes its data engine and drops it from the
' config store and then from mobjQueueItems. DoCmd_AddJobFromSchedule resolves a job and schedule
' item from the session, builds and opens a project for it, checks publishing under botflow
' licensing, opens import data when needed and hands everything to the job view's AddQueueItem.
' The form fields mobjSession, mobjDiag, mobjBots and mobjMgrConfig are shared by the handlers,
' and every AddTraceItem and AddTraceErr call is guarded so a missing or disabled mobjDiag only
' skips logging. Errors go to MyPrintErr, either from a Catch block or from an On Error label that
' resumes at the next statement.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports FOXControls
Imports FOXClientLicense
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXLanguage
Imports FOXProject
Imports FOXSession
Imports MibeVik
Imports FOXTechFTP
Imports FOXTechHllapi
Imports FOXTechImages
Imports FOXTechPDF
Imports DraroRa
Imports FOXThemes
Imports FOXTokens
Imports FOXWin32

Partial Public Class frmManager
    Inherits Form

    ''' <summary>
    ''' Detaches a deleted queue item from its bots and removes it. Each bot ID is looked up in
    ''' mobjBots, and IDs not found are skipped. A bot owned by this item loses its owner and is
    ''' reset, a bot with no owner is reset too, and a bot owned by a different queue item is left
    ''' as it is and only traced.
    ''' </summary>
    Private Sub DeleteQueueItem(objQueueItem As CQueueItem)

        ' Collects the computer names of the bots that get reset; it becomes the history entry's
        ' BotNames.
        Dim lstBotNames As List(Of String) = New List(Of String)

        ' Any run-time error jumps to L0, which logs it and resumes at the statement after the one
        ' that failed, so the deletion carries on past a failing step.
        On Error GoTo L0

        Dim objHistoryEntry As CDataProjectHistory.CDataProjectHistoricalEntry
        Dim intErrNum As Integer
        Dim strErrDesc As String

        For Each intBotID As Integer In objQueueItem.BotIDs

            If mobjBots.ContainsKey(intBotID) Then

                If mobjBots(intBotID).OwnerQueueItem IsNot Nothing Then

                    ' Ownership is matched by QueueItemID, not by object identity.
                    If mobjBots(intBotID).OwnerQueueItem.QueueItemID = objQueueItem.QueueItemID Then

                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by the DELETED QueueItem(" & objQueueItem.Nickname & ")", level:=1, popup:=True)

                        mobjBots(intBotID).OwnerQueueItem = Nothing
                        ResetBotRunState(mobjBots(intBotID))
                        lstBotNames.Add(mobjBots(intBotID).BotComputerName)

                    ElseIf mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then

                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is being used by another QueueItem(" & mobjBots(intBotID).OwnerQueueItem.Nickname & ") -> The DELETED QueueItem(" & objQueueItem.Nickname & ")", level:=1, popup:=True)

                    End If

                Else

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Bot(" & mobjBots(intBotID).BotComputerName & ") is NOT being used by any Queue Item -> The DELETED QueueItem(" & objQueueItem.Nickname & ")", level:=1, popup:=True)

                    ' An unowned bot listed on the deleted item is reset and recorded just like an
                    ' owned one.
                    ResetBotRunState(mobjBots(intBotID))
                    lstBotNames.Add(mobjBots(intBotID).BotComputerName)

                End If

            End If

        Next

        ' A single run-state change is raised, for the first bot ID only, after all bots are
        ' reset. With an empty BotIDs list the index throws; L0 logs it and execution continues
        ' with the history entry.
        mobjBots.HandleBotRunStateChanged(Nothing, objQueueItem.BotIDs(0))

        ' The history entry is built from the queue item before its database is closed and before
        ' it leaves the collections; StoppedDate is the current local time as text.
        objHistoryEntry = New CDataProjectHistory.CDataProjectHistoricalEntry(objQueueItem, "")
        objHistoryEntry.BotNames = lstBotNames
        objHistoryEntry.StoppedDate = Now.ToString()
        mobjDataProjectHistory.AddHistoryEntry(objHistoryEntry)

        If objQueueItem.DataEng.IsOpen Then

            objQueueItem.DataEng.CloseDatabase(True)

        End If

        ' The in-memory entry in mobjQueueItems, keyed by the ID as a string, is removed only when
        ' removal from the config store succeeds, so both stay in step; on failure the item stays
        ' listed and a trace is written.
        If Not mobjMgrConfig.RemoveQueueItem(objQueueItem) Then

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The QueueItem -> " & objQueueItem.Nickname & " failed to be removed from tblQueueItems", level:=1, popup:=True)

        Else

            mobjQueueItems.RemoveByKey(objQueueItem.QueueItemID.ToString)

        End If

        ' Turns off the L0 handler before leaving, so nothing after this point can jump back into
        ' it.
        On Error Resume Next
        Exit Sub

L0:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        ' Resume Next returns to the statement after the failing one, so one error does not abort
        ' the remaining steps of the deletion.
        Resume Next

    End Sub

#Region "Command Functions"

    ''' <summary>
    ''' Queues a job fired by a schedule item. A missing job or schedule only traces and returns,
    ''' with no history entry or alert. Otherwise a fresh CProject is built and opened on the form's
    ''' UI thread through Invoke, which blocks until OpenProject returns; failure to open, or an
    ''' unpublished botflow while botflow licensing is on, records a cancelled history entry, sends
    ''' an alert and returns. Import jobs also get their database opened before the job, engine and
    ''' project reach AddQueueItem.
    ''' </summary>
    Private Sub DoCmd_AddJobFromSchedule(intJobID As Integer, intScheduleID As Integer)
        Const THIS_MARK As String = "cmd_AddJobFromSchedule"
        Dim objJob As CJob = Nothing
        Dim intAddedThreadID As Integer
        Dim objProject As CProject
        Dim objScheduleItem As CScheduleItem = Nothing
        Dim objDataEng As CEngine_Database
        ' Every trace in this method is tagged with the calling thread's managed ID through the
        ' index argument.
        Dim intCurrentThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim blnRunAfterTask As Boolean = False
        Dim strFoxProjectPath As String
        Dim strDataPath As String
        Dim intQueueitemid As Integer
        Dim lstBotIDs As List(Of Integer) = Nothing
        Dim blnPreSetholdata As Boolean
        Dim blnUnmarkRecords As Boolean
        Dim strEventLogMessage As String = String.Empty
        Dim strNickname As String

        Try
            'Get Job
            objJob = mobjSession.Jobs.Job(intJobID.ToString)

            If objJob Is Nothing Then

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to find Job with an ID of """ & intJobID & """!", index:=intCurrentThreadID)

                Exit Sub

            End If

            'Get Schedule Item
            objScheduleItem = mobjSession.ScheduleItems.Schedule(intScheduleID)

            If objScheduleItem Is Nothing Then

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Failed to find Schedule with an ID of """ & intScheduleID & """!", index:=intCurrentThreadID)

                Exit Sub

            End If

            'Get params
            strNickname = objJob.JobName
            ' The job supplies the project path, the data path and the bot list; scheduled runs
            ' always pass blnUnmarkRecords as True to AddQueueItem.
            strFoxProjectPath = objJob.FullProjectPath
            strDataPath = objJob.FullDatabasePath
            lstBotIDs = objJob.BotIDs
            intQueueitemid = intJobID
            blnPreSetholdata = True
            blnUnmarkRecords = True

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then

                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strNickname -> " & strNickname, index:=intCurrentThreadID)
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strFOXFilepath-> " & strFoxProjectPath, index:=intCurrentThreadID)
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "strDataFilepath-> " & strDataPath, index:=intCurrentThreadID)
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "blnUnmarkRecords ->" & blnUnmarkRecords, index:=intCurrentThreadID)

                For i = 0 To lstBotIDs.Count - 1

                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "(List of Bots) Bot [" & i.ToString & "] ID -> " & lstBotIDs(i).ToString, level:=1, index:=intCurrentThreadID)

                Next

            End If

            objProject = Nothing

            Dim strBotSpacePath As String = String.Empty

            ' Diag, LanguageEngine, CurrentUser and SessionSettings come from the session; the
            ' collections, stacks and definition objects assigned later in this block are new
            ' objects created for this project.
            objProject = New CProject

            With objProject

                'Get references.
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
                .EmulatorDefs = New CEmulatorDefs
                ' The emulator connections are given the same definitions object the project
                ' holds.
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
                .Dirty = New CDirty

                'Set references.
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

                'Set references.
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

                .SessionSettings = Me.mobjSession.SessionSettings
                ' Marks these settings for the FoxHub product and outside demo mode before the
                ' project is opened.
                .SessionSettings.ProductName = "FoxHub"
                .SessionSettings.DemoMode = False

            End With

            'Open Project.
            If Not CBool(Invoke(Function() objProject.OpenProject(strFoxProjectPath, False))) Then

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Project " & strFoxProjectPath & " Failed to open.", level:=0, popup:=True, index:=intCurrentThreadID)

                ' A project that will not open ends the scheduled run: a cancelled history entry
                ' is written with Schedule as its source, then an alert is sent.
                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Schedule)

                'Send Botflow Missing Alert
                strEventLogMessage = mobjLanguage.Lang("ALERT_SCHEDULE_ITEM_MISSING_BOTFLOW")
                ' The alert text is a language resource with placeholders: ~#1 becomes the
                ' schedule start, ~#2 the job name, ~#3 the project path.
                strEventLogMessage = strEventLogMessage.Replace("~#1", objScheduleItem.StartDateTime)
                strEventLogMessage = strEventLogMessage.Replace("~#2", objJob.JobName)
                strEventLogMessage = strEventLogMessage.Replace("~#3", objJob.FullProjectPath)
                mobjSession.SendAlert(strEventLogMessage)

                Exit Sub

            End If

            'Read only project check
            If mobjSession.LicenseActivationHelper.BotflowLicenseing Then
                ' Publishing is checked only when the license helper's BotflowLicenseing is set.
                If mobjSession.IsBotFlowPublished(objProject) = False Then

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Botflow " & strFoxProjectPath & " is not published!", level:=0, popup:=True, index:=intCurrentThreadID)

                    'Close botflow - only want one copy of a project open.
                    objProject.CloseProject(False, True, False, True, True)
                    objProject = Nothing

                    CreateCancelledHistoryEntry(objJob, genmMgrSourceType.Schedule)

                    'Send Botflow Not Published Alert
                    strEventLogMessage = mobjLanguage.Lang("ALERT_BOTFLOW_NOTPUBLISHED")
                    ' Here the placeholders differ from the open-failure alert: ~#1 is the project
                    ' path, ~#2 the job name and ~#3 the literal source Schedule.
                    strEventLogMessage = strEventLogMessage.Replace("~#1", objJob.FullProjectPath)
                    strEventLogMessage = strEventLogMessage.Replace("~#2", objJob.JobName)
                    strEventLogMessage = strEventLogMessage.Replace("~#3", "Schedule")
                    mobjSession.SendAlert(strEventLogMessage)

                    Exit Sub

                End If
            End If

            'Check if the project has an After Task
            If objProject IsNot Nothing AndAlso objProject.AfterTask IsNot Nothing Then

                ' The flag is passed to AddQueueItem with the job.
                blnRunAfterTask = True

            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "mobjSchedulerThread.AddJob -> Job(" & strNickname & ") " & "Project '" & strFoxProjectPath & "' has an 'After Task' blnRunAfterTask -> " & blnRunAfterTask.ToString, level:=0, popup:=False, index:=intCurrentThreadID)

            'Data load feature - open the database for the QueueItem
            objDataEng = objJob.DataEng
            ' Only Import jobs open their database here; other job types pass the job's own
            ' DataEng, possibly Nothing, to AddQueueItem unchanged.
            If objJob.JobType = genmMgrJobType.Import Then

                If objDataEng Is Nothing Then

                    ' A job without an engine gets a new one, which is configured below and passed
                    ' on.
                    objDataEng = New CEngine_Database

                End If

                objDataEng.Diag = mobjDiag
                objDataEng.SessionSettings = objProject.SessionSettings

                'Optimization:[TASK]2647, [Defect]2573
                'Suppress statistics message, occurring once for each instance created.
                mobjSession.SuppressMessages = True

                Dim objdlgImport As CImport = New CImport
                objdlgImport.ControlCore = mobjSession
                objdlgImport.CurrentUser = mobjUsers.CurrentUser
                objdlgImport.DataEng = objDataEng
                objdlgImport.DataImport = mobjDataImport
                objdlgImport.EngineTokens = mobjEngineTokens
                objdlgImport.DemoMode = False

                Dim objImportTemplate As CImportTemplate = New CImportTemplate
                objImportTemplate.LanguageEngine = mobjLanguage
                objImportTemplate.SessionSettings = mobjSession.SessionSettings
                Dim blnListSemiColon As Boolean = False
                Dim strListSemiColonRecID As String = String.Empty
                Dim strListSemiColonPath As String = String.Empty
                ' The extension may carry a record suffix after an exclamation mark. For
                ' C:\d\list.mdb!Cust the extension is .MDB!CUST; the suffix !CUST is longer than
                ' 1, so blnListSemiColon is set and the extension is cut to .MDB. A lone
                ' exclamation mark leaves the extension as .MDB!, which matches no case below, so
                ' no database is opened.
                strListSemiColonPath = Path.GetExtension(strDataPath).ToUpper

                If strListSemiColonPath.Contains("!") Then

                    strListSemiColonRecID = strListSemiColonPath.Substring(strListSemiColonPath.IndexOf("!"))

                    If strListSemiColonRecID.Length > 1 Then

                        blnListSemiColon = True
                        strListSemiColonPath = Strings.Left(strListSemiColonPath, strListSemiColonPath.Length - strListSemiColonRecID.Length)

                    Else

                        intQueueitemid = strListSemiColonRecID.Length

                    End If

                End If

                Select Case strListSemiColonPath
                    Case ".ACCDB", ".MDB"

                        ' With a suffix the data path is used as given; without one, an
                        ' exclamation mark and the file name without extension are appended, so
                        ' C:\d\list.mdb opens as C:\d\list.mdb!list.
                        If blnListSemiColon Then

                            objDataEng.GetDatabase(strDataPath, genmDataSourceType.MSJetOLEDB, False, True, False)

                        Else

                            objDataEng.GetDatabase(strDataPath & "!" & Path.GetFileNameWithoutExtension(strDataPath), genmDataSourceType.MSJetOLEDB, False, True, False)

                            Dim strTableSyntaxError As String = strDataPath & "!" & Path.GetFileNameWithoutExtension(strDataPath)

                        End If

                    ' Extensions other than .ACCDB, .MDB and .DBF open nothing here.
                    Case ".DBF"

                        'This is the same db open cmd we execute in the frmManager to open the database.
                        'This must be set to this specification to return a valid connection string.
                        'This is required in our candidate read routine.
                        objDataEng.GetDatabase(strDataPath, genmDataSourceType.Foxpro, False, True, False)

                End Select

                ' A failed open is only traced; the job is still queued with that engine.
                If objDataEng.IsOpen = False AndAlso mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Failed to open the Database!" & objDataEng.DatabasePath & "\" & objDataEng.DatabaseName & " Failed.", level:=0, popup:=True, index:=intCurrentThreadID)

            End If

            ' mblnSuppressMessages is set just around AddQueueItem; it and the session flag are
            ' cleared right after, and again in Catch, so an exception cannot leave messages
            ' hidden.
            mblnSuppressMessages = True

            ' intAddedThreadID is passed as a variable, so AddQueueItem can write the created ID
            ' back into it through a ByRef parameter. The trace below reports that value.
            ' A job the queue refuses closes the project opened for it.
            If Not ucJobView_FTMgr1.AddQueueItem(objJob, objDataEng, objProject, intAddedThreadID, False, blnUnmarkRecords, blnRunAfterTask, genmMgrSourceType.Schedule, Nothing, objScheduleItem) Then objProject.CloseProject(False, True, False, True, True)

            'Optimization:[TASK]2647, [Defect]2573
            'Restore visibility of statistics message.
            mblnSuppressMessages = False
            ' Cleared on every path, though it is only set for Import jobs.
            mobjSession.SuppressMessages = False

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully Created QueueItem with ID -> [" & intAddedThreadID & "]", index:=intCurrentThreadID)

        Catch

            mblnSuppressMessages = False
            mobjSession.SuppressMessages = False

            ' Inside a Catch block, Err holds the caught exception's number and description, which
            ' feed both the trace and MyPrintErr.
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then

                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

            End If

            MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        End Try

    End Sub

    ''' <summary>
    ''' Warns and stops for accounts flagged CannotChangePassword; otherwise asks the security
    ''' module to change the current user's password, passing the form's window handle as an Int32.
    ''' </summary>
    Private Sub DoCmd_ChangePassword()

        Const THIS_MARK As String = "Cmd_ChangePassword"

        On Error GoTo L0
        If mobjSession.CurrentUser.CannotChangePassword Then

            MsgBox("The password on this account may not be changed.", MsgBoxStyle.Exclamation, "Warning")

        Else

            mobjSession.Core.AppSecurity.ChangePassword(mobjSession.CurrentUser.ProfileID, Me.Handle.ToInt32)

        End If

        On Error Resume Next
        Exit Sub

L0:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Cancels the diagnostic trace; without a diagnostics object it returns at once.
    ''' </summary>
    Private Sub DoCmd_DiagCancelLog()

        Const THIS_MARK As String = "Cmd_DiagCancelLog"

        On Error GoTo L1
        If mobjDiag Is Nothing Then

            Exit Sub

        End If

        ' Confirmation is asked only when more than one trace item exists; DefaultButton2 makes No
        ' the default, and any answer but Yes keeps the log.
        If mobjDiag.TraceItems.Count > 1 Then

            If MsgBox("Are you sure you want to cancel the log?", MsgBoxStyle.Exclamation Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Warning") <> vbYes Then

                Exit Sub

            End If

        End If

        ' Same call as DoCmd_DiagStopLog except that the second argument is False.
        mobjDiag.StopTrace(True, False)

        On Error Resume Next
        Exit Sub

L1:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Opens the manager configuration folder, ConfigPath trimmed, in the shell when it names an
    ''' existing directory; a blank or missing path shows a warning with the path quoted instead.
    ''' </summary>
    Private Sub DoCmd_GoToFTConfigurationMdb()

        Dim strPath As String = String.Empty
        Dim blnFileOpened As Boolean = False

        On Error GoTo L0
        strPath = mobjMgrConfig.ConfigPath.Trim

        If strPath <> String.Empty AndAlso Directory.Exists(strPath) Then

            Process.Start(strPath)

            blnFileOpened = True

        End If

        ' Error trapping is off from here, so the warning and exit cannot re-enter L0.
        On Error Resume Next
        If Not blnFileOpened Then

            MsgBox("Unable to open the folder as the path is invalid:" & vbCrLf & vbCrLf & """" & strPath & """", MsgBoxStyle.Exclamation, "Warning")

        End If

        Exit Sub

L0:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Starts the trace with StartTrace(True). There is no Nothing check on mobjDiag here; a
    ''' missing object raises and is reported through MyPrintErr.
    ''' </summary>
    Private Sub DoCmd_DiagStartLog()

        On Error GoTo L0
        mobjDiag.StartTrace(True)

        On Error Resume Next
        Exit Sub

L0:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Asks for a log file and starts tracing to it; cancelling the dialog starts nothing.
    ''' </summary>
    Private Sub DoCmd_DiagStartLogToFile()

        Dim strLogFilepath As String = String.Empty
        Dim dlgSaveLog As SaveFileDialog = New SaveFileDialog()

        On Error GoTo L0

        With dlgSaveLog
            .Title = "Save Log As"
            .InitialDirectory = "C:\"
            .Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
            .FilterIndex = 1

            'Optimization:[TASK]2647, [Defect]2573
            'If user selected a file, start trace to file.
            If .ShowDialog() = DialogResult.OK Then

                '[Defect]3706
                strLogFilepath = .FileName()

                ' A name entered without an extension gets .txt, so C:\logs\run becomes
                ' C:\logs\run.txt; any other extension is kept.
                If FileIO.FileSystem.GetFileInfo(strLogFilepath).Extension.ToUpper = "" Then
                    strLogFilepath = strLogFilepath & ".txt"
                End If

                mobjDiag.StartTrace(False, strLogFilepath)

            End If

        End With

        ' Resume Next from L0 also leads here, so the dialog is disposed whether or not an error
        ' occurred.
        On Error Resume Next

        If Not dlgSaveLog Is Nothing Then

            dlgSaveLog.Dispose()
            dlgSaveLog = Nothing

        End If
        Exit Sub

L0:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' Stops the trace with StopTrace(True, True); without a diagnostics object it returns at once.
    ''' </summary>
    Private Sub DoCmd_DiagStopLog()

        Const THIS_MARK As String = "Cmd_DiagStopLog"

        On Error GoTo L0
        If mobjDiag Is Nothing Then

            Exit Sub

        End If

        mobjDiag.StopTrace(True, True)

        On Error Resume Next
        Exit Sub

L0:     MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

#End Region

End Class
