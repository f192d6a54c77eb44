' Loads the Hub form's bots, bot run states, jobs and machine ports from the manager configuration
' into the shared collections, and refreshes the bot and job views from them. LoadBots may first
' register the local machine as a bot, then reads the bot list and starts a background scan. The
' scan runs through a single CScanBotsThread that is replaced only when it has no scans running.
' The status worker and the job loader may run off the UI thread, so each view refresh is handed
' to the form's thread through Invoke. LoadPorts copies port numbers only onto bots already
' present in mobjBots, so it has effect only after the bots are loaded.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess
Imports FOXSession
Imports FOXWin32
Imports DraroRa
Imports FOXConstants
Imports FOXEnum
Imports FOXDiag
Imports FOXLanguage
Imports FOXCore
Imports GalvaTor
Imports LandeZa
Imports FOXTechSlack
Imports MibeVik
Imports FOXProject
Imports FOXCollection
Imports FOXTechHllapi
Imports FOXControls
Imports FOXThemes
Imports FOXEncryption
Imports FOXEncryptionHelper

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region "Methods"

    ''' <summary>
    ''' Returns True once the bot list has been read, whether or not a new scan was started. Returns
    ''' False when a required session object is missing, when reading the bots fails, or after a
    ''' runtime error.
    ''' </summary>
    Private Function LoadBots() As Boolean
        ' Passed to SaveBotToBotsTableAndGetBotID with blnAlreadyStored; neither is read again in
        ' this method.
        Dim lngBotID As Integer = 0
        Dim blnAlreadyStored As Boolean = False
        ' Set when a scan is already running, so that starting a new scan is skipped while the
        ' method still succeeds.
        Dim blnCancelOperation As Boolean = False

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)

        ' The result stays False on every early exit through ExitPoint until all steps have
        ' completed.
        LoadBots = False

        'Check require Hub's Session values.
        If mobjSession Is Nothing OrElse mobjSession.MgrConfig Is Nothing OrElse mobjSession.Bots Is Nothing Then GoTo ExitPoint

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before attempted add of local Bot " & System.Environment.MachineName & " : mobjSession.SessionSettings.ExePath = " & mobjSession.SessionSettings.ExePath, 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)

        ' The local machine is added only when no bot entry for it exists under any Windows user.
        ' It also needs FoxBot.exe in the Hub's executable folder and an installed FoxService
        ' Windows service. The user is recorded as unknown, with an empty name.
        If Not mobjMgrConfig.LocalBotExistsForAnyUser Then
            If mobjSession.FTWin32Helper.FileExists(FileIO.FileSystem.CombinePath(mobjSession.SessionSettings.ExePath, "FoxBot.exe"), True, False) AndAlso mobjSession.FTWin32Helper.ServiceExists("FoxService", Nothing) Then
                Call mobjMgrConfig.SaveBotToBotsTableAndGetBotID(System.Environment.MachineName, genmWindowsUser.enmWU_UNKNOWN, "", lngBotID, blnAlreadyStored) 'Set in mobjSession.Bots.
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Local Bot " & System.Environment.MachineName & " passed edits to be added to the bot list.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Local Bot " & System.Environment.MachineName & " did not pass edits to be added to the bot list.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After attempted add of local Bot " & System.Environment.MachineName, 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        End If

        ' Reading the bots runs even when the local add was skipped, so bots already stored in the
        ' configuration still load. A failed read ends the method with False and starts no scan.
        If Not mobjMgrConfig.ReadBotsFromConfig Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to read in the Bots from FTManager.mdb", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            GoTo ExitPoint
        End If

        'Scan for Bots.
        If mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread = New CScanBotsThread
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjScanBotThread is NOTHING, create a new mbojScanBotThread object.", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        ElseIf mobjScanBotsThread.Count < 1 Then
            mobjScanBotsThread = Nothing
            mobjScanBotsThread = New CScanBotsThread
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjScanBotThread already exists with NO running scans destroy the old and recreate a new mobjScanthread object.", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        Else
            ' A scan in progress is left alone, and the method still returns True because the bot
            ' list itself was read.
            blnCancelOperation = True
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjScanBotThread already exists cannot Scan because scan in progress", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        End If
        If Not blnCancelOperation Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Start a new Scan.", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            With mobjScanBotsThread
                .Start(mobjDiag, mobjBots, mobjServiceClient, True, "")
            End With
        Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Do not Scan, unexpected existing Scan.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        End If

        LoadBots = True

' The normal and failure paths both pass through here, so the exit trace is written once. Resume
' Next keeps a failing trace call from re-entering the handler.
ExitPoint:
        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)
        Exit Function
' After an error the remaining steps are skipped and the function returns False.
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        LoadBots = False
        ' Resume ExitPoint clears the error and sends control through the exit trace.
        Resume ExitPoint
    End Function

    ''' <summary>
    ''' Walks the session's bots and asks the service client to refresh each one's service status.
    ''' The resulting BotRunState decides whether to query the bot's current run state or mark it
    ''' unknown. Each bot is then pushed to the dashboard while that view is showing.
    ''' </summary>
    Private Sub LoadBotStatus_ThreadWorker()
        ' Built once, so each bot's refresh can be marshalled to the UI thread with Invoke.
        Dim LoadBotStatusUpdateBotDelegate As Action(Of CBot) = AddressOf LoadBotStatusUpdateBot

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)

        For Each objBot In mobjSession.Bots.Values
            'Only need to check if the previously were set to OFFLINE.
            mobjServiceClient.UpdateBotServiceStatus(objBot.BotID)

            ' The branch is chosen on BotRunState as it stands after the UpdateBotServiceStatus
            ' call. Only Offline and Online are kept; any other value is reset below.
            Select Case objBot.BotRunState
                Case genmBotRunState.enmBRS_Offline
                    'Is Offline, no need to update.
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The call to mobjServiceClient.UpdateBotServiceStatus(" & objBot.BotComputerName & ") Returned 'OFFLINE'.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
                Case genmBotRunState.enmBRS_Online
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The call to mobjServiceClient.UpdateBotServiceStatus(" & objBot.BotComputerName & ") Returned 'ONLINE'.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
                    ' For an online bot the service client is asked for its current run state. A
                    ' False result is only traced, and the loop goes on.
                    If Not mobjServiceClient.GetBotCurrentRunState(objBot) Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The call to mobjServiceClient.GetBotCurrentRunState(" & objBot.BotComputerName & ") Returned 'FALSE'.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
                    End If
                Case Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The call to mobjServiceClient.UpdateBotServiceStatus(" & objBot.BotComputerName & ") Returned an unexpected value -> " & objBot.BotRunState.ToString() & ".", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)

                    With objBot
                        ' Any state other than Offline or Online is replaced by Unknown, with its
                        ' Unknown detail, before the view can show it.
                        .SetBotRunState(genmBotRunState.enmBRS_Unknown, genmBotRunState_Detail.enmBRSD_Unknown_Docid, False)
                    End With
            End Select

            ' The stop flag is checked after the current bot's status has been updated but before
            ' the bot is shown. So the last bot handled may not reach the view.
            If mblnStopStatusUpdate Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mblnStopStatusUpdate is set to " & CStr(mblnStopStatusUpdate) & " Exit For loop to allow the thead to end gracefully.", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
                Exit For
            End If

            ' The view is refreshed only while the bots dashboard is the current view. Status
            ' updates still run under other views.
            If (mvenmCurrentMgrView = genmMgrView.enmView_Dashboard_Bots) Then
                If Me.InvokeRequired Then
                    ' Invoke blocks this worker until the UI thread has refreshed the bot, so bots
                    ' appear one at a time in loop order.
                    Me.Invoke(LoadBotStatusUpdateBotDelegate, objBot)
                Else
                    LoadBotStatusUpdateBot(objBot)
                End If
            End If
        Next objBot

        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)
        LoadBotStatusUpdateBotDelegate = Nothing
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next continues at the statement after the one that failed, so an error while
        ' handling one bot lets the loop go on to the others.
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, either called directly or through Invoke from the status worker. It
    ''' asks the bot view control to redraw the given bot's state.
    ''' </summary>
    Private Sub LoadBotStatusUpdateBot(objBot As CBot)
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)

        Me.ucBotView_FTMgr1.DoCmd_RefreshBotStateOnLoad(objBot)

        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the jobs, then refreshes the job view even when loading failed. The view therefore
    ''' shows whatever reached mobjSession.Jobs.
    ''' </summary>
    Private Sub LoadJobsAsynch()
        ' Recorded so that the enter and exit traces show which thread ran the load.
        Dim lngLoadJobsThreadID As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, lngLoadJobsThreadID)

        If Not LoadJobs() Then 'Set in mobjSession.Jobs.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjSession.jobs failed to be loaded with the Jobs from FTManager.mdb.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
        End If

        If Me.InvokeRequired Then
            ' Invoke runs RefreshView on the form's thread with the six arguments given and blocks
            ' until it returns.
            Me.Invoke(New Action(Of Boolean, Boolean, Integer, Boolean, Integer, Boolean)(AddressOf ucJobView_FTMgr1.RefreshView), False, False, 0, False, 0, False)
        Else
            ucJobView_FTMgr1.RefreshView(False, False, 0, False, 0, False)
        End If

        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, lngLoadJobsThreadID)
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads the jobs from the configuration into a temporary CJobs and builds a fresh CJob for
    ''' each one. Each job's project file and database file are checked on disk, and the job is
    ''' added to mobjSession.Jobs keyed by its ID as text. Returns False if the session objects are
    ''' missing or the read fails.
    ''' </summary>
    Private Function LoadJobs() As Boolean
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)

        LoadJobs = False

        ' Jobs are read into this local collection first; only the rebuilt copies reach the
        ' session.
        Dim objJobs As New CJobs

        'Check require Hub's Session values.
        If mobjSession Is Nothing OrElse mobjSession.MgrConfig Is Nothing OrElse mobjSession.Jobs Is Nothing Then Exit Function

        If Not mobjSession.MgrConfig.ReadJobs(objJobs) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to read in the Projects from FTManager.mdb.", 0, 0, True, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            Exit Function
        End If

        For Each objJob As CJob In objJobs.Values
            Dim objLoadedJob As CJob
            Dim strDatabase As String

            ' The new job takes its name, ID and bot IDs from the stored job; the other two
            ' constructor arguments are passed as Nothing.
            objLoadedJob = New CJob(objJob.JobName, objJob.JobID, Nothing, Nothing, objJob.BotIDs)

            objLoadedJob.FullDatabasePath = objJob.FullDatabasePath
            objLoadedJob.FullProjectPath = objJob.FullProjectPath

            objLoadedJob.Notes = objJob.Notes
            objLoadedJob.JobType = objJob.JobType
            ' A job's project counts as valid only if its project file exists on disk at load
            ' time.
            objLoadedJob.IsValidJobProject = mobjSession.FTWin32Helper.FileExists(objLoadedJob.FullProjectPath, True, False)
            objLoadedJob.StartupTaskID = objJob.StartupTaskID

            'Determine the job's database details.
            strDatabase = String.Empty
            ' Matching is a substring test on the whole upper-cased path, with DBF checked first
            ' for paths that carry no "!" table suffix. A path that matches
            ' none of the three leaves strDatabase empty and SourceDatabaseType unset here.
            If InStr(objLoadedJob.FullDatabasePath.ToUpper, "DBF") > 0 AndAlso InStr(objLoadedJob.FullDatabasePath, "!") = 0 Then
                'Is a DBF file.
                objLoadedJob.SourceDatabaseType = genmDataSourceType.enmDST_DBF
                ' Without a "!" suffix the whole path is the database file, so C:\Data\Orders.dbf
                ' is checked as it stands.
                strDatabase = objLoadedJob.FullDatabasePath
            ElseIf InStr(objLoadedJob.FullDatabasePath.ToUpper, "MDB") > 0 Then
                'Is an MDB file.
                objLoadedJob.SourceDatabaseType = genmDataSourceType.enmDST_MDB
                ' The database file is the part of the path before the first "!". For
                ' C:\Data\Orders.mdb!Customers, InStr finds "!" at position 19, so Mid takes
                ' characters 1 to 18 and gives C:\Data\Orders.mdb.
                strDatabase = Mid(objLoadedJob.FullDatabasePath, 1, InStr(objLoadedJob.FullDatabasePath, "!") - 1)
            ElseIf InStr(objLoadedJob.FullDatabasePath.ToUpper, "ACCDB") > 0 Then
                'Is an ACCDB file, handled as an MDB file.
                objLoadedJob.SourceDatabaseType = genmDataSourceType.enmDST_MDB
                ' Reached only when the path contains neither DBF nor MDB. An ACCDB path that also
                ' matches MDB goes through the branch above, which gives the same type and the
                ' same split.
                strDatabase = Mid(objLoadedJob.FullDatabasePath, 1, InStr(objLoadedJob.FullDatabasePath, "!") - 1)
            End If
            ' Records whether the derived database file exists at load time.
            objLoadedJob.IsValidDatabase = mobjSession.FTWin32Helper.FileExists(strDatabase, True, False)

            ' Added to the existing session collection, which is not cleared here, under the job
            ' ID in text form.
            mobjSession.Jobs.Add(objLoadedJob.JobID.ToString, objLoadedJob)
        Next objJob

        LoadJobs = True

        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next continues after the failing statement, so an error on one job still lets the
        ' remaining jobs load.
        Resume Next
    End Function

    ''' <summary>
    ''' Rebuilds the port table from the configuration and copies each bot's port number onto the
    ''' matching bot in mobjBots. Entries whose bot key is not in mobjBots are skipped, so bots must
    ''' be loaded first. The function value is never set to False, so early exits return the Boolean
    ''' default of False.
    ''' </summary>
    Private Function LoadPorts() As Boolean
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)

        'Check require Hub's Session values.
        If mobjBots Is Nothing OrElse mobjBots.Ports Is Nothing OrElse mobjMgrConfig Is Nothing Then GoTo ExitPoint

        ' Cleared first, so the table holds only what ReadMachinePorts reads on this call.
        mobjBots.Ports.Clear()

        If Not (mobjMgrConfig.ReadMachinePorts(mobjBots.Ports)) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to read in the Ports for the Hub's Bots.", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
            GoTo ExitPoint
        End If

        ' Each port entry's value holds bot keys paired with port numbers. A pair with key K and
        ' value 8080 sets bot K's PortNumber to 8080 if K is loaded. If a bot appears under more
        ' than one entry, the last one enumerated wins.
        For Each objPort In mobjBots.Ports
            For Each objBot In objPort.Value
                If mobjBots.ContainsKey(objBot.Key) Then
                    mobjBots.Item(objBot.Key).PortNumber = objBot.Value
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Loading Bot '" & mobjBots.Item(objBot.Key).BotComputerName & "' User name: '" & mobjBots.Item(objBot.Key).WindowsUsername & "' Port number -> [" & mobjBots.Item(objBot.Key).PortNumber.ToString() & "].", 0, 0, False, genmTraceLineColor.enmTLC_Normal, True, False, -1)
                End If
            Next objBot
        Next objPort

        LoadPorts = True

ExitPoint:
        On Error Resume Next
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, genmTraceLineColor.enmTLC_Normal, -1)
        Exit Function
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.enmTLC_Error, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next continues after the failing statement, so one bad entry does not stop the
        ' remaining ports being applied, and the function can still reach True.
        Resume Next
    End Function

#End Region

End Class
