Imports DraroRa
Imports System.ComponentModel
Imports System.Linq
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXCore
Imports FOXProject
Imports FOXSession

Partial Public Class ucItemsView_FTMgr
    Inherits UserControl

    '----------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------

    Public Sub DoCmd_RefreshBotStateOnLoad(ByRef objBot As CBot)
        '-------------------------------------------------------------------
        ' Update the grid to reflect the current status of the bot
        ' - called on form load after bot running status established
        '-------------------------------------------------------------------
        Dim intLoop As Integer = 0
        Dim strFriendlyBotRunState As String = String.Empty
        Dim strFriendlyBotRunState_DetailText As String = String.Empty

        On Error GoTo LocalErr

        'Exit if we are not currently on the Bots view
        If mvenmCurrentView <> genmViewCenterViewFTMgr.vbots Then
            Exit Sub
        End If

        'go through the rows and find the one with this bot in it
        With ucGrid1
            ' Grid rows are numbered from 1.
            For intLoop = 1 To .RowCount
                ' Every row tag is cast to CBot. That only holds on the bots view, which is why
                ' the method exits on any other view.
                If objBot.BotID = CType(.GetRowTag(intLoop), CBot).BotID Then
                    'update the status cell
                    strFriendlyBotRunState = mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState)
                    strFriendlyBotRunState_DetailText = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)

                    .SetCellText(intLoop, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS), strFriendlyBotRunState, False)

                    'update the details cell
                    .SetCellText(intLoop, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS), strFriendlyBotRunState_DetailText, False)

                    ' Only the first row with a matching BotID is updated.
                    Exit For
                End If

            Next intLoop
        End With

        On Error Resume Next
        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        ' Resume Next continues at the statement after the one that failed, so the rest of the
        ' method still runs.
        Resume Next
    End Sub

    Public Sub DoCmd_RestartBot()
        '------------------------------------------------------------------------
        'This method restarts the bot to make it available for jobs
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'called from: objRestartBot.Click                                                    
        'calls: none
        '------------------------------------------------------------------------
        Dim intBotID As Integer = 0
        Dim strNewStatus As String = String.Empty
        Dim objBot As CBot = Nothing

        On Error GoTo LocalErr

        'get the bot id
        With ucGrid1
            ' Only the first selected row is used. With no selection this raises, and the handler
            ' resumes at the following statement with objBot still Nothing.
            objBot = CType(.GetRowTag(.SelectedRows.Item(0)), CBot)
            intBotID = objBot.BotID
            ' Column 2 is addressed by number, not through ColumnNoByColumnKey. The text is
            ' replaced only when it contains the "CONNECTION ERROR:" marker.
            If .GetCellText(.SelectedRows(0), 2).Contains("CONNECTION ERROR:") Then
                .SetCellText(.SelectedRows(0), 2, "RECONNECTING", False)
            End If
        End With

        'remove any existing jobs and free the bot for a new job
        With mobjBots
            ' Only a Running bot is switched to Running__Restarting. Bots in any other state get
            ' no state change here.
            If .Item(intBotID).BotRunState = genmBotRunState.Running Then
                .Item(intBotID).BotRunState = genmBotRunState.Running__Restarting
            End If
        End With

        On Error Resume Next
        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Sub DoCmd_RunJob()
        '------------------------------------------------------------------------
        'This method runs the selected job from the jobs view
        'This method assigns the connections to the Stack of the job to be run
        'Execut and Finish this Stack each time a Queue Item completes
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'called from: objRunSelectedJob.Click, tmrMain.Tick, OpenFromCommandLine                                     
        'calls: AddQueueItem   
        '------------------------------------------------------------------------
        Dim intThreadID As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim objProject As CProject = Nothing
        Dim objDataDatabase As CEngine_Database = Nothing
        Dim objQueueItem As CQueueItem = Nothing
        Dim strRunAfterTask As String = String.Empty
        Dim strJobData As String = String.Empty
        Dim blnHasAfterTask As Boolean = False
        Dim strHasAfterTaskResult As String = String.Empty
        ' Captured before the wait cursor is set, so CleanUp can put it back on every exit path.
        Dim objCurSelCursor As Cursor = Cursor.Current
        Dim lstJobsOrdered As List(Of CJob) = Nothing
        Dim dictSelectedJobs As Dictionary(Of Integer, CJob) = Nothing
        Dim intJobIndex As Integer = 0
        Dim objSelJob As CJob = Nothing
        Dim intNdx As Integer = 0

        On Error GoTo LocalErr

        'trace entry of the method
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
        mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0, genmTraceLineColor.Gray)

        'if there is not a selected project or the current view is not jobs, then exit
        If mobjSession Is Nothing OrElse _
           mvenmCurrentView <> genmViewCenterViewFTMgr.vjobs OrElse _
           ucGrid1.RowCount < 1 OrElse _
           ucGrid1.SelectedRows.Count < 1 Then GoTo CleanUp

        'set cursor to wait
        Cursor.Current = Cursors.WaitCursor

        'Iterate over the selected Jobs based on the order in which they appear in the ucGrid 
        lstJobsOrdered = New List(Of CJob)
        dictSelectedJobs = New Dictionary(Of Integer, CJob)
        With ucGrid1
            For intJobIndex = 0 To .SelectedRows.Count - 1
                ' SelectedRows holds grid row numbers, so the dictionary is keyed by row. A row
                ' listed twice makes Add raise; the handler logs it and resumes at the next
                ' statement, so that row is queued once.
                dictSelectedJobs.Add(.SelectedRows.Item(intJobIndex), CType(.GetRowTag(.SelectedRows.Item(intJobIndex)), CJob))
            Next
            'Order the selected Jobs based on the row order(applicable if user selects a Job without 
            'selecting the preceding Job)
            For intNdx = 1 To .RowCount
                ' Rows run from 1 to RowCount, so this loop restores grid order whatever the click
                ' order. Example: selecting row 5 and then row 2 gives keys {5, 2}, and the jobs
                ' are run as row 2 then row 5.
                If dictSelectedJobs.ContainsKey(intNdx) Then
                    lstJobsOrdered.Add(dictSelectedJobs.Item(intNdx))
                End If
            Next
        End With

        For Each objSelJob In lstJobsOrdered

            ' Reset for every job so one job's After Task flag does not carry over to the next.
            blnHasAfterTask = False

            ' Database jobs need both a valid project and a valid database. Every other job type
            ' needs only a valid project. Invalid jobs are traced and skipped, not reported to the
            ' user.
            If objSelJob.JobType = genmMgrJobType.rpaDatabase Then
                If (Not objSelJob.IsValidJobProject) OrElse _
                    (Not objSelJob.IsValidDatabase) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Job " & objSelJob.JobName & " Project is valid = " & CStr(objSelJob.IsValidJobProject) & _
                                            " Database is Valid = " & CStr(objSelJob.IsValidDatabase) & ". This resulted in the Job NOT being added to the run Queue!")
                    End If
                    Continue For
                End If
            ElseIf (Not objSelJob.IsValidJobProject) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Job " & objSelJob.JobName & " Project is valid = " & CStr(objSelJob.IsValidJobProject) & _
                                            " Database is Valid = " & CStr(objSelJob.IsValidDatabase) & ". This resulted in the Job NOT being added to the run Queue!")
                End If
                Continue For
            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Bef -> OpenProject(" & objSelJob.FullProjectPath & ") for Job(" & objSelJob.JobID & ")",
                                     , , , , , , intThreadID)

            'open the project
            objProject = New CProject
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
                ' Both objects must exist before they are linked, so this assignment comes after
                ' the two New statements above.
                .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                .FTPConnections = New FOXTechFTP.CFtpConnections
                .Credentials = New CCredentials
                .PdfConnections = New FOXTechPDF.CPdfConnections
                .Stack = New CStack
                .LiveStack = New CStack
                ' This replaces the session RunSettings assigned earlier in this block. The
                ' project ends up with its own new CRunSettings, and the same holds for
                ' ActionsDefs and BuildDef further down.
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

                'assign the dirty object
                .Dirty = New CDirty
                .Variables.Dirty = .Dirty
                .LookupLists.Dirty = .Dirty
                .FileTemplates.Dirty = .Dirty
                .ExcelConnections.Dirty = .Dirty
                .EmulatorConnections.Dirty = .Dirty
                .FTPConnections.Dirty = .Dirty
                .Credentials.Dirty = .Dirty
                .PdfConnections.Dirty = .Dirty

                ' ProductName and DemoMode are set on the object taken from the session, before
                ' OpenProject reads it.
                .SessionSettings = mobjSession.SessionSettings
                .SessionSettings.ProductName = "FoxHub"
                .SessionSettings.DemoMode = False

                'note that when looking for connections on a job and the user user cancelled the relink process:
                'openproject always returns "False"
                'and setting Variables = Nothing to indicate the open fails
                'so we DO NOT want the flag set to cause the system to bomb because we are looking for connections - not actions definitions!
                If (Not .OpenProject(Me.Handle,
                                     objSelJob.FullProjectPath,
                                     True, False, False, True, True, False, True)) Then

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Aft -> OpenProject(" & objSelJob.FullProjectPath &
                                          ") for Job(" & objSelJob.JobID & ") -> " & "Failed",
                                             , , , , , , intThreadID)

                    ' Answering Yes keeps going with the project even though OpenProject returned
                    ' False. No, or closing the box, skips only this job and moves to the next
                    ' selected one. The style adds up to 4 + 16 + 32 + 256 = 308, and
                    ' DefaultButton2 makes No the default.
                    If MsgBox("The botflow """ & objSelJob.FullProjectPath & """ " & "Failed to open, do you want to load this botflow?",
                              CType(CInt(MsgBoxStyle.YesNo) + CInt(MsgBoxStyle.Critical) + CInt(MsgBoxStyle.DefaultButton2), MsgBoxStyle),
                              "Warning") <> MsgBoxResult.Yes Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "User chose to CANCEL running current Job(" & objSelJob.JobID & ") -> " &
                                                 "Skip the current Job for running",
                                                 , , , , , , intThreadID)
                        Continue For
                    End If
                End If
                ' objProject was just created with New, so only AfterTask decides this.
                ' blnHasAfterTask is then handed to both the queue item and AddQueueItem.
                If (objProject IsNot Nothing) AndAlso (objProject.AfterTask Is Nothing) = False Then
                    blnHasAfterTask = True
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Job(" & objSelJob.JobID & ", " & objSelJob.JobName &
                                              ") " & "Project " & "'" & objSelJob.FullProjectPath & "' " & "has an 'After Task' " & "blnRunAfterTask" & " -> " & blnHasAfterTask.ToString,
                                                , , , , , , intThreadID)
                End If
            End With

            'open the database
            objDataDatabase = Nothing
            If objSelJob.JobType = genmMgrJobType.rpaDatabase Then
                objDataDatabase = New CEngine_Database
                With objDataDatabase
                    .Diag = mobjDiag
                    .SessionSettings = mobjSession.SessionSettings
                    .RunSettings = mobjSession.RunSettings
                    .MgrDatabase = True

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Bef -> GetDatabase(" & objSelJob.FullDatabasePath &
                                           ") for Job(" & objSelJob.JobID & ")",
                                           , , , , , , intThreadID)

                    ' The return value is not used. Whether the open worked is judged afterwards
                    ' from the session error flag and from IsOpen.
                    .GetDatabase(objSelJob.FullDatabasePath, objSelJob.SourceDatabaseType, False, True)
                End With

                'If the databse open generated an error we should continue to process the job.  
                'There potentially could be script in the run procedure that
                'can handle (or not handle) the errors. 
                'Since the run procedure is unknown at this point just make sure the error state
                'is reset so that we process the next file in the queue.
                If mobjSession.RunSettings.Error_Action.ErrorOccurred Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), mobjSession.RunSettings.Error_Action.ExtraErrorInfo, 0, 0, False)
                        mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), mobjSession.RunSettings.Error_Action.ErrorNum, mobjSession.RunSettings.Error_Action.ErrorDesc, 0, genmTraceLineColor.Error)
                    End If
                    ' The error flag is read from mobjSession.RunSettings, the object handed to
                    ' the database as its RunSettings. It is cleared here so a failed open does
                    ' not show up as an error for the next job in the loop.
                    mobjSession.RunSettings.Error_Action.ErrorOccurred = False
                End If
                If (Not objDataDatabase.IsOpen) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Aft -> GetDatabase(" & objSelJob.FullDatabasePath &
                                           ") for Job(" & objSelJob.JobID & ") -> " & "Failed to open database",
                                           , , , , , , intThreadID)
                    ' Answering Yes queues the job with a database whose IsOpen is False. No skips
                    ' this job only.
                    If MsgBox("The Database " & """" & objSelJob.FullDatabasePath & """" & " " & "Failed to open, do you want to Run this job?",
                              CType(CInt(MsgBoxStyle.YesNo) + CInt(MsgBoxStyle.Critical) + CInt(MsgBoxStyle.DefaultButton2), MsgBoxStyle),
                              "Warning") <> MsgBoxResult.Yes Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "User chose to CANCEL running current Job(" & objSelJob.JobID & ") -> " &
                                                 "Skip the current Job for running",
                                                , , , , , , intThreadID)
                        Continue For
                    End If
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Aft -> GetDatabase(" & objSelJob.FullDatabasePath &
                                           ") for Job(" & objSelJob.JobID & ") -> " & "Successfully opened database",
                                           , , , , , , intThreadID)
                End If
            End If

            'Add item to the queue
            '---------------------------------------------------------------------------------------------
            objQueueItem = New CQueueItem(objSelJob.JobName, objProject, objDataDatabase, objSelJob.BotIDs, mobjBots)
            With objQueueItem
                .Diag = mobjDiag
                .FullDataPath = objSelJob.FullDatabasePath
                .ProjectPath = objSelJob.FullProjectPath
                .JobType = objSelJob.JobType
                .RunAfterTask = blnHasAfterTask
                ' Both paths queue the job through AddQueueItem. With UseNewQueueItemThreads
                ' False only the trace lines around it differ.
                If mobjDiag IsNot Nothing AndAlso Not mobjDiag.UseNewQueueItemThreads Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Bef -> " & "AddDataProject()" & " -> " & "ProjectPath(" & .ProjectPath & ")" & ", " &
                                          "DataPath(" & .FullDataPath & ")", , , , , , , intThreadID)
                    If (Not AddQueueItem(objSelJob, objDataDatabase, objProject, 0, False, False, blnHasAfterTask)) Then GoTo CleanUp
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Queue item -> " & .Nickname & " was successfully loaded into the Run Queue.")
                Else
                    'try adding the queueltem to the current job
                    If (Not AddQueueItem(objSelJob, objDataDatabase, objProject, 0, False, False, blnHasAfterTask)) Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "FAILED to add the QueueItem '" & .Nickname & "' to " & "mobjQueueItems! ", , , True)
                        ' A failed AddQueueItem leaves the whole loop. The remaining selected jobs
                        ' are not processed and RefreshManagerView is not raised.
                        GoTo CleanUp
                    End If

                    'if we made it here, queueltem was added successfully
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "SUCCESSFULLY added QueueItem '" & .Nickname & "' to " & "mobjQueueItems! ", , , True)
                End If
            End With
        Next 'Job

        'force a refresh of the view to display the added items in the queue
        'this will also automagically update the caption on the new job dialog which shows 
        'the next job number in the sequence based on the highest jobno
        RaiseEvent RefreshManagerView(genmManagerStartupStep.sNone)

' Reached both from the early guard and after the loop, so the list, the dictionary and the cursor
' are reset on every path. A GoTo from inside the loop also lands here.
CleanUp:
        On Error Resume Next

        'trace that we have exited the function
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
        mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0, genmTraceLineColor.Gray)

        'deallocate memory
        'make sure that we have objects to deactivate
        If lstJobsOrdered IsNot Nothing Then
            lstJobsOrdered.Clear()
            lstJobsOrdered = Nothing
        End If
        If dictSelectedJobs IsNot Nothing Then
            dictSelectedJobs.Clear()
            dictSelectedJobs = Nothing
        End If

        'reset the cursor
        Cursor.Current = objCurSelCursor
        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        ' Execution carries on with the statement after the failing one, inside the same job, and
        ' not at CleanUp.
        Resume Next
    End Sub

    Public Sub DoCmd_ShowBotDetails()
        '-------------------------------------------------------------------------------------------------------
        ' This method shows bot details when the diag bot details command is selected
        ' ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'called from: objShowBotDetails.Click
        'calls: To the frmDiagDetails
        '-------------------------------------------------------------------------------------------------------
        Dim strBotName As String = String.Empty
        Dim objBot As CBot = Nothing
        Dim frmDiag_Details As frmDiag_Details_FTMgr = Nothing

        On Error GoTo LocalErr

        'create an instance of the diagnostic details form
        frmDiag_Details = New frmDiag_Details_FTMgr

        'get the bot for the selected row
        With ucGrid1
            ' Only the first selected row is shown. Its tag must be a CBot, so this is meant for
            ' the bots view.
            objBot = CType(.GetRowTag(.SelectedRows(0)), CBot)
        End With

        'show the bot details
        With frmDiag_Details
            .Session = mobjSession
            .Bot = objBot
            .DetailsType = genmMgrFrmDiagDetailsType.rpaBot
            ' Show(Me) opens the form modeless with this control as owner. Clearing the variable
            ' below does not close it.
            .Show(Me)
        End With

        'deallocate memory
        On Error Resume Next
        frmDiag_Details = Nothing

        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Sub DoCmd_ShowJobDetails()
        '-------------------------------------------------------------------------------------------------------
        ' This method shows bot diag job details for a selected job
        ' ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'called from: objShowJobDetails.Click
        'calls: To the frmDiagDetails
        '-------------------------------------------------------------------------------------------------------
        Dim strJobName As String = String.Empty
        Dim objJob As CJob = Nothing
        Dim frmDiag_Details As frmDiag_Details_FTMgr = Nothing

        On Error GoTo LocalErr

        'create an instance of the diagnostic details form
        frmDiag_Details = New frmDiag_Details_FTMgr

        'get the job for the selected row
        With ucGrid1
            ' Only the first selected row is shown. Its tag must be a CJob.
            objJob = CType(.GetRowTag(.SelectedRows(0)), CJob)
        End With

        'show the job details
        With frmDiag_Details
            .Session = mobjSession
            .Job = objJob
            .DetailsType = genmMgrFrmDiagDetailsType.rpaJob
            .Show(Me)
        End With

        'deallocate memory
        On Error Resume Next
        frmDiag_Details = Nothing

        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Sub DoCmd_ShowScheduleDetails()
        '-------------------------------------------------------------------------------------------------------
        ' This method shows bot diag schedule details for a selected schedule
        ' ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'called from: objShowScheduleDetails.Click
        'calls: To the frmDiagDetails
        '-------------------------------------------------------------------------------------------------------
        Dim strScheduleName As String = String.Empty
        Dim objSchedule As CScheduleItem = Nothing
        Dim frmDiag_Details As frmDiag_Details_FTMgr = Nothing

        On Error GoTo LocalErr

        'create an instance of the diagnostic details form
        frmDiag_Details = New frmDiag_Details_FTMgr

        'get the schedule for the selected row
        With ucGrid1
            ' Only the first selected row is shown. Its tag must be a CScheduleItem.
            objSchedule = CType(.GetRowTag(.SelectedRows(0)), CScheduleItem)
        End With

        'show the schedule details
        With frmDiag_Details
            .Session = mobjSession
            .Schedule = objSchedule
            .DetailsType = genmMgrFrmDiagDetailsType.rpaSchedule
            .Show(Me)
        End With

        'deallocate memory
        On Error Resume Next
        frmDiag_Details = Nothing

        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Sub DoCmd_SelectJobType()
        '----------------------------------------------------------------------------------------------------
        'Copied from the OnMenuItemClick event of the new menu item of the Toolb arContextMenu of the 
        'Outlook explorer program.  
        '
        'This method shows the dialog to select the type of job the user wants FTMgr to run                                                           
        '----------------------------------------------------------------------------------------------------                                                               
        Dim frmJobType As frmJobType = Nothing
        ' Assigning Nothing to an enum gives its zero value. It is overwritten before use unless
        ' the dialog is cancelled.
        Dim venmMgrJobType As genmMgrJobType = Nothing

        On Error GoTo LocalErr

        'create an instance of the frmJobType
        frmJobType = New frmJobType

        'select the type of job to add
        With frmJobType
            .Session = mobjSession
            .ShowDialog(Me)
            ' Any result other than Cancel goes on to DoCmd_AddJobPrompt with the chosen JobType.
            If (.DialogResult = DialogResult.Cancel) Then GoTo CleanUp
            venmMgrJobType = .JobType
        End With

        'add a new botflow job
        DoCmd_AddJobPrompt(venmMgrJobType)

CleanUp:
        'deallocate memory etc
        On Error Resume Next
        If frmJobType IsNot Nothing Then
            ' Runs on every path, including cancel and after DoCmd_AddJobPrompt returns.
            frmJobType.Close()
            frmJobType = Nothing
        End If
        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Function HasFocus() As Boolean
        '---------------------------------------------------------------------------------------------------
        'Returns a boolean value indicating whether the usercontrol has focus.   Need to check each
        'control that could have focus as the Me.Focused Property only returns TRUE when the object
        'itself has focus not if a subcontrol on the user control has focus.
        '---------------------------------------------------------------------------------------------------
        Dim blnHasFocus As Boolean = False
        Dim objNextControl As Control = Nothing

        On Error GoTo ErrorHandler

        'Check if current control has focus
        If Me.Focused Then
            blnHasFocus = True
        Else
            'Loop through all controls on form to see if we can find one that has focus.  If we do 
            'It indicates that the usercontrol (Form) has focus.
            For Each objNextControl In Me.Controls
                If objNextControl.Focused Then
                    blnHasFocus = True
                    Exit For
                End If
            Next
        End If

        On Error Resume Next
        HasFocus = blnHasFocus

        Exit Function

ErrorHandler:

        'Return Current Error Information.  
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next

    End Function

    ''' <summary>
    ''' Enumerates through the list of strings and checks if all string entries are empty
    ''' </summary>
    ''' <param name="lstStrings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsListEmptyStrings(lstStrings As List(Of String)) As Boolean
        ' A Nothing list counts as empty and returns True.
        If lstStrings Is Nothing Then
            IsListEmptyStrings = True
        Else

            Try
                ' All returns True on an empty list. Examples: {} gives True, {"", Nothing} gives
                ' True, {"", "a"} gives False.
                If lstStrings.All(Function(x) String.IsNullOrEmpty(x)) Then
                    IsListEmptyStrings = True
                    Exit Function
                End If
            Catch ex As Exception
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn() Then _
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Error = '" & ex.ToString() & "'")
            End Try
            ' Also the result when All throws, after the error has been traced.
            IsListEmptyStrings = False
        End If
    End Function

    Public Sub RefreshView(Optional blnForceRefresh As Boolean = False)
        '----------------------------------------------------------------------------------------------------
        'This method is used to refresh the current view without the need of restoring the previous selections
        'It exists to allow timely updating of the view in the managers.  For example after selecting 'Reset Bot'
        'the user wants to be able to see the updated information without the need to navigate forwards and 
        'backwards.  Should be called when there is an data changes in the underlying collections of CJobs(mobjJobs),
        'CQueueItems(mobjQueueItems) or CBots(mobjBots)
        'Calls: SwitchView
        '----------------------------------------------------------------------------------------------------
        On Error GoTo LocalErr

        ' The current view is rebuilt through SwitchView. blnForceRefresh is passed on unchanged.
        SwitchView(mvenmCurrentView, blnForceRefresh)
        On Error Resume Next
        Exit Sub

LocalErr:
        'display an error message if an error occurs
        With Err()
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With
        Resume Next
    End Sub

    Public Function ShowResetBotMenuItem() As Boolean
        '-----------------------------------------------------------------------------------------------------------------
        ' Here we check if the Reset bot menu item should be shown.Actually, this is built to facilitate two different 
        ' rules. Show the menu item in case of:
        '  a) Multi selection, with all bots selected being in “bsConnectionErrorPaused” state
        '  b) Single selection, with the selected bot being in “bsConnectionErrorPaused” state
        ' If the menu item satisfies one of these condition, then display the menu item.
        ' Don't display the menu item in all other cases
        '-----------------------------------------------------------------------------------------------------------------

        Dim blnResetBot As Boolean = False
        Dim blnOtherBot As Boolean = False
        Dim blnResetBotAvailable As Boolean = False

        On Error GoTo ErrorHandler

        ShowResetBotMenuItem = False

        'check the state of the bots in the selected rows
        With ucGrid1
            If .SelectedRows.Count = 0 Then Exit Function

            ' The row tag is cast to CBot, so this assumes the bots view. A different tag type
            ' raises and goes to the handler.
            For intLoop = 0 To .SelectedRows.Count - 1
                'check if the selected row has bot in reset state
                If (CType(.GetRowTag(.SelectedRows(intLoop)), CBot).BotRunState = genmBotRunState.ConnectionErrorPaused) Then
                    blnResetBot = True
                Else
                    blnOtherBot = True
                End If

                'Optimization.  If user has selected two bots, in different states 
                'we will not be showing the menu item.
                If blnOtherBot AndAlso blnResetBot Then Exit For
            Next intLoop
            If blnOtherBot AndAlso blnResetBot Then Exit Function
            If blnOtherBot Then Exit Function

            ' True only when every selected bot is ConnectionErrorPaused. Example: three selected,
            ' all paused, gives True. Two paused and one running gives False. No selection gives
            ' False.
            If blnResetBot Then blnResetBotAvailable = True
        End With

        On Error Resume Next
        ShowResetBotMenuItem = blnResetBotAvailable

        Exit Function

ErrorHandler:

        'display an error message if an error occurs
        With Err()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description, 0, genmTraceLineColor.Error)
            End If

            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), .Number, .Description)
        End With

        Resume Next

    End Function

End Class
