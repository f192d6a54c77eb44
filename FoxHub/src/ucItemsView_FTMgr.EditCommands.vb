' Implements the item-view edit commands for bots, jobs and schedule items: adding, deleting,
' editing and finding bots, and editing or deleting jobs and schedule items. DoCmd_Delete and
' DoCmd_Edit route by mvenmCurrentView to the bot, job or schedule-item method, which takes the
' tag of the first selected ucGrid1 row as its target object. The bot and job commands write to
' the stored configuration through MgrConfig and update the in-memory collections (mobjBots,
' mobjSession.Jobs), and the schedule commands change mobjSession.ScheduleItems. Each command then
' rebuilds the grid with RefreshBotDisplay, LoadJobs or LoadScheduleItems. DoCmd_FindBots sends
' each bot chosen in the scan dialog through DoCmd_AddBot, which either starts the shared
' mobjScanBotsThread or hands the new bot to it. Every method uses On Error GoTo PROC_ERR with
' Resume Next, so a failing step is traced and reported, and execution continues with the
' statement after it.
Option Explicit On
Option Infer Off
Imports FoxHub.modMain
Imports FOXDiag.modDiag
Imports FOXEnum.modEnum
Imports FOXTokens.modTokens
Imports System.ServiceProcess
Imports FOXCore
Imports FOXCollection
Imports FOXEncrypt
Imports FOXEncryption
Imports FOXEncryptionHelper
Imports FOXClientLicense
Imports FOXHubAPI
Imports FOXHubAlerts
Imports FOXImapAPI
Imports FOXProject
Imports FOXSession
Imports DraroRa
Imports MibeVik
Imports GalvaTor
Imports FOXTechFTP
Imports FOXTechHllapi
Imports FOXTechImages
Imports FOXTechSlack
Imports LandeZa
Imports IxsaZo
Imports FOXTechPDF
Imports System.Security.Permissions
Imports FOXDiag
Imports System.Reflection

Partial Public Class ucItemsView_FTMgr
    Inherits UserControl

#Region "cmd methods"

    ''' <summary>
    ''' Adds one bot by computer name unless a bot with that name already exists. The check trims
    ''' and upper-cases both sides, so " host1" matches "HOST1", and a match only reselects the
    ''' existing bot in the grid. A new bot has its notes written through mobjMgrConfig, is added to
    ''' mobjBots and is then scanned. A fresh mobjScanBotsThread is started when none exists or the
    ''' current one reports a Count below 1. Otherwise the bot is queued on the running thread with
    ''' AddScan.
    ''' </summary>
    Public Sub DoCmd_AddBot(ByVal strBotComputerName As String, ByVal strNotes As String, Optional ByVal intTRACE_INDENT As Integer = 0)

        Dim objBot As CBot = Nothing
        Dim intBotID As Integer = 0
        Dim bolScannerActive As Boolean = False
        ' FTIDs is never filled in this method, so each CScanBotsThread built here receives an
        ' empty list.
        Dim FTIDs As List(Of String) = New List(Of String)


        On Error GoTo PROC_ERR

        For Each objBot In mobjBots.Values
            If objBot.BotComputerName.Trim.ToUpper = strBotComputerName.Trim.ToUpper Then
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Computer (" & strBotComputerName & ") already EXISTS in the current list of available Bots.", intTRACE_INDENT)
                RefreshBotDisplay(True, False, 0, True, objBot.BotID, False)
                ' A duplicate skips straight to PROC_EXIT, so mobjBots, the configuration and the
                ' scan thread stay untouched.
                GoTo PROC_EXIT
            Else
            End If
        Next
        objBot = New CBot(strBotComputerName, intBotID)
        ' The new bot starts with empty Foxtrot and Windows credentials. Only the name, the notes
        ' and the diagnostics object come from the caller.
        With objBot
            .Diag = mobjDiag
            .Notes = strNotes
            .FoxtrotUsername = String.Empty
            .FoxtrotPassword = String.Empty
            .WindowsUsername = String.Empty
            .WindowsPassword = String.Empty
        End With

        ' A failed notes update is only traced. The bot is still added to mobjBots and scanned.
        If Not mobjMgrConfig.UpdateBotNotes(objBot) Then If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "The notes field failed to be updated for BotComputerName -> " & objBot.BotComputerName, intTRACE_INDENT)

        mobjBots.AddBot(objBot)

        RefreshBotDisplay(True, False, 0, True, intBotID, False)

        ' bolScannerActive ends True only when a thread exists with a Count of 1 or more. A thread
        ' with a Count of 0 is discarded and replaced, and the replacement is then started below
        ' like a new one.
        If mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread = New CScanBotsThread(FTIDs)
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mobjScanBotThread is NOTHING, create a new mbojScanBotThread object.", intTRACE_INDENT)

        Else
            If mobjScanBotsThread.Count < 1 Then
                mobjScanBotsThread = Nothing
                mobjScanBotsThread = New CScanBotsThread(FTIDs)
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mobjScanBotThread already exists with NO running scans destroy the old and recreate a new mobjScanthread object.", intTRACE_INDENT)

            Else
                bolScannerActive = True
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mobjScanBotThread already exists with running scans", intTRACE_INDENT)

            End If
        End If

        If Not bolScannerActive Then
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Start a new Scan.", intTRACE_INDENT)
            With mobjScanBotsThread
                ' Start receives the whole mobjBots collection and the service client, whereas the
                ' AddScan branch passes only this bot's name and ID.
                .Start(mobjDiag, mobjBots, mobjServiceClient, True, "")
            End With
        Else
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Add to an existing Scan.", intTRACE_INDENT)
            With mobjScanBotsThread
                .AddScan(objBot.BotComputerName, objBot.BotID)
            End With
        End If

        RefreshBotDisplay(False, False, 0, False, 0, True)

PROC_EXIT:
        ' Cleanup runs under Resume Next, so a failure here is ignored instead of jumping back
        ' into PROC_ERR.
        On Error Resume Next
        FTIDs = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        ' Resume Next returns to the statement after the failing one, so the remaining steps of
        ' the method still run after an error.
        Resume Next

    End Sub

    ''' <summary>
    ''' Opens the schedule dialog in Add mode. On OK, it stores a new CScheduleItem, filled from the
    ''' dialog's item through Copy, under a free integer key in mobjSession.ScheduleItems. It then
    ''' reloads the grid with that key. Cancelling, or a missing session or collection, adds
    ''' nothing.
    ''' </summary>
    Public Sub DoCmd_AddScheduleItem()

        Dim frmEditSchedule As frmScheduleItemJob = Nothing
        Dim intNextAutoID As Integer = 0
        Dim objScheduleItem As CScheduleItem = Nothing

        On Error GoTo PROC_ERR

        If mobjSession Is Nothing OrElse
                mobjSession.ScheduleItems Is Nothing Then GoTo PROC_EXIT

        If CType(mobjSession.CurrentUser.FTOPrefVal(genmFTO.AdminSkillLevel), genmExperienceLevel) = genmExperienceLevel.Advanced Then
            frmEditSchedule = New frmScheduleItemJob
        Else
            frmEditSchedule = New frmScheduleItemJob
        End If

        With frmEditSchedule
            .Session = mobjSession
            .Mode = genmFormMode.Add
            .ShowDialog()
            If .DialogResult <> DialogResult.OK Then GoTo PROC_EXIT
        End With

        ' A separate object is stored, so the collection does not hold the dialog's own
        ' ScheduleItem instance. The dialog itself is disposed in PROC_EXIT.
        objScheduleItem = New CScheduleItem
        objScheduleItem.Copy(frmEditSchedule.ScheduleItem)

        With mobjSession.ScheduleItems
            ' The new ID starts at the current count plus one and moves past any key in use. With 3
            ' entries the new one gets ScheduleID 4, stored under key 4.
            intNextAutoID = .Count + 1
            Do While .Schedule(intNextAutoID) IsNot Nothing
                intNextAutoID += 1
            Loop
            objScheduleItem.ScheduleID = intNextAutoID
            .Add(intNextAutoID, objScheduleItem)
        End With

        ' Receives the new key, in the same argument pattern the edit commands use after saving.
        LoadScheduleItems(True, False, 0, True, intNextAutoID, False)

PROC_EXIT:
        On Error Resume Next
        If Not frmEditSchedule Is Nothing Then frmEditSchedule.Dispose() : frmEditSchedule = Nothing
        objScheduleItem = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Routes a delete request to the method for the view held in mvenmCurrentView. Nothing happens
    ''' while the control is disabled.
    ''' </summary>
    Public Sub DoCmd_Delete()

        On Error GoTo PROC_ERR

        If Not Enabled Then GoTo PROC_EXIT

        Select Case mvenmCurrentView

            Case genmViewCenterViewFTMgr.Bot
                'Delete Bot
                DoCmd_DeleteBot()

            Case genmViewCenterViewFTMgr.Job
                'Delete Job
                DoCmd_DeleteJob()

            Case genmViewCenterViewFTMgr.ScheduleItem
                'Delete Schedule Item
                DoCmd_DeleteScheduleItem()

            Case Else

                MyPrintMsg(MethodInfo.GetCurrentMethod, "Add code here.")

        End Select


PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Deletes the bot in the first selected grid row after a Yes/No confirmation whose default
    ''' button is No. The record is removed through mobjSession.MgrConfig first. Only when that
    ''' succeeds is the bot dropped from mobjBots, the grid rebuilt around the old row position and
    ''' the CBot disposed. A failed removal therefore leaves memory and the display as they were.
    ''' </summary>
    Public Sub DoCmd_DeleteBot()

        Dim intSelectedBotGridRow As Integer = 0
        Dim intSelectedBotID As Integer = 0
        Dim strSelectedBotComputerName As String = String.Empty
        Dim objSelectedBot As CBot = Nothing

        On Error GoTo PROC_ERR

        If ucGrid1.SelectedRows Is Nothing OrElse ucGrid1.SelectedRows.Count = 0 Then GoTo PROC_EXIT

        'Store the scroll bar and row selection info for afterwards redisplay.
        intSelectedBotGridRow = ucGrid1.SelectedRows.Item(0)
        objSelectedBot = CType(ucGrid1.GetRowTag(intSelectedBotGridRow), CBot)

        With objSelectedBot
            intSelectedBotID = .BotID
            strSelectedBotComputerName = .BotComputerName
        End With

        If MsgBox("Are you sure you want to delete the " & Chr(34) & strSelectedBotComputerName & Chr(34) & " bot?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then GoTo PROC_EXIT

        If Not mobjSession.MgrConfig.RemoveBot(objSelectedBot) Then

            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Bot with computer name " & strSelectedBotComputerName & " Failed to be removed from FTManager.mdb.", 1, , True)

        Else

            'Remove the Bot from the Bots object.
            If mobjBots.ContainsKey(intSelectedBotID) Then mobjBots.RemoveByKey(intSelectedBotID)

            'Redisplay items
            RefreshBotDisplay(True, True, intSelectedBotGridRow, False, 0, False)

            ' Disposed only after the bot has left mobjBots and the grid has been rebuilt without
            ' it.
            objSelectedBot.Dispose()

        End If

PROC_EXIT:
        On Error Resume Next
        objSelectedBot = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Deletes the selected job with the same confirm-then-remove order as DoCmd_DeleteBot. A
    ''' failed MgrConfig.RemoveJob is traced and leaves mobjSession.Jobs unchanged. Jobs are keyed
    ''' by JobID as a string, so job 12 is removed under the key "12".
    ''' </summary>
    Public Sub DoCmd_DeleteJob()

        Dim objSelectedJob As CJob = Nothing

        On Error GoTo PROC_ERR

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod, 0)

        If ucGrid1.SelectedRows Is Nothing OrElse ucGrid1.SelectedRows.Count = 0 Then GoTo PROC_EXIT

        With ucGrid1
            objSelectedJob = CType(.GetRowTag(.SelectedRows.Item(0)), CJob)
        End With

        If MsgBox("Are you sure you want to delete the " & Chr(34) & objSelectedJob.JobName & Chr(34) & " job?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then GoTo PROC_EXIT

        If Not mobjSession.MgrConfig.RemoveJob(objSelectedJob) Then

            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Job with jobID " & objSelectedJob.JobID.ToString & " Failed to be removed from FTManager.mdb.", 0, , True)

        Else

            'Remove the Job from the Jobs object.
            mobjSession.Jobs.Remove(objSelectedJob.JobID.ToString)

            'Redisplay items
            LoadJobs(True, True, 1, False, 0, False)

            ' The job object is disposed last, once it is out of mobjSession.Jobs and the grid has
            ' been reloaded.
            objSelectedJob.Dispose()

        End If

PROC_EXIT:
        On Error Resume Next
        objSelectedJob = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Removes the selected schedule item from mobjSession.ScheduleItems by its ScheduleID, the key
    ''' DoCmd_AddScheduleItem stored it under, and then reloads the grid. Unlike the bot and job
    ''' deletes, it asks for no confirmation and calls no MgrConfig method.
    ''' </summary>
    Public Sub DoCmd_DeleteScheduleItem()

        Dim objSelectedScheduleItem As CScheduleItem = Nothing
        Dim intSelectedScheduleItemIdx As Integer = 0

        On Error GoTo PROC_ERR

        If mobjSession Is Nothing OrElse
                                    mobjSession.ScheduleItems Is Nothing Then GoTo PROC_EXIT

        With ucGrid1
            objSelectedScheduleItem = CType(.GetRowTag(.SelectedRows(0)), CScheduleItem)
        End With
        intSelectedScheduleItemIdx = objSelectedScheduleItem.ScheduleID

        With mobjSession.ScheduleItems
            .RemoveByKey(intSelectedScheduleItemIdx)
        End With

        LoadScheduleItems(True, True, 1, False, 0, False)

PROC_EXIT:
        On Error Resume Next
        objSelectedScheduleItem = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows the wait cursor while it runs. The cursor captured on entry is restored in PROC_EXIT,
    ''' which is also reached after an error because PROC_ERR resumes execution.
    ''' </summary>
    Public Sub DoCmd_Duplicate()

        Dim strName As String = String.Empty
        Dim curOldCursor As Cursor = Cursor.Current

        On Error GoTo PROC_ERR

        If Not Enabled Then GoTo PROC_EXIT

        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        Select Case mvenmCurrentView

        End Select

PROC_EXIT:
        On Error Resume Next
        Cursor.Current = curOldCursor
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Routes an edit to the bot, job or schedule-item method by mvenmCurrentView. Other views, and
    ''' a disabled control, do nothing.
    ''' </summary>
    Public Sub DoCmd_Edit()

        On Error GoTo PROC_ERR

        If Not Enabled Then GoTo PROC_EXIT

        Select Case mvenmCurrentView

            Case genmViewCenterViewFTMgr.Bot
                'Edit Bot
                DoCmd_EditBot()

            Case genmViewCenterViewFTMgr.Job
                'Edit Job
                DoCmd_EditJob()

            Case genmViewCenterViewFTMgr.ScheduleItem
                'Edit Schedule Item
                DoCmd_EditScheduleItem()

        End Select

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub
    ''' <summary>
    ''' Edits the bot in the first selected row through frmBot, which is given the session and the
    ''' bot ID and returns BotComputerName and Notes. On OK, the bot in mobjBots is updated in
    ''' place. A changed computer name also resets its run state to Not_Checked/NotSet and passes it
    ''' to UpdateBotStatusAfterEdit before the values are saved. The grid is refreshed whether the
    ''' dialog was accepted or cancelled.
    ''' </summary>
    Public Sub DoCmd_EditBot()
        Dim frmEditBot As frmBot = New frmBot
        Dim lngBotID As Integer = 0
        Dim strName As String = String.Empty
        Dim objBot As CBot = Nothing
        Dim strBotComputerName As String = String.Empty
        Dim strMemberComputerName As String = String.Empty

        On Error GoTo PROC_ERR

        With ucGrid1
            objBot = CType(.GetRowTag(.SelectedRows.Item(0)), CBot)
            lngBotID = objBot.BotID

            strMemberComputerName = objBot.BotComputerName

        End With

        'Launch the EditFTMgrBot Session Wizard.
        With frmEditBot
            .ControlCore = mobjSession
            .BotIDToEdit = lngBotID
            .FormMode = genmFormMode.Edit
            .FTWin32Helper = mobjSession.FTWin32Helper

            .ShowDialog()
            'After the Edit EditFTMgrBot Session Wizard has completed then...
            If .DialogResult = Windows.Forms.DialogResult.OK Then

                'Update the bot from the Bots object.
                If mobjBots.ContainsKey(lngBotID) Then
                    mobjBots.Item(lngBotID).BotComputerName = .BotComputerName
                    mobjBots.Item(lngBotID).Notes = .Notes
                    ' The comparison is exact and case-sensitive, unlike the trimmed, upper-cased
                    ' check in DoCmd_AddBot, so renaming "BOT1" to "bot1" counts as a change and
                    ' resets the status.
                    If strMemberComputerName <> .BotComputerName Then

                        mobjBots.Item(lngBotID).BotRunState = genmBotRunState.Not_Checked
                        mobjBots.Item(lngBotID).BotRunState_Detail = genmBotRunState_Detail.NotSet

                        UpdateBotStatusAfterEdit(mobjBots.Item(lngBotID))
                    End If

                    ' A failed save is only traced. The in-memory changes to the bot are kept.
                    If Not mobjMgrConfig.SaveEditedBotValues(mobjBots.Item(lngBotID)) Then
                        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Failed to Save " & mobjBots.Item(lngBotID).BotID.ToString & "'s edited Values Computer name -> " & mobjBots.Item(lngBotID).BotComputerName & " and Notes -> " & mobjBots.Item(lngBotID).Notes, 1, , True)
                    End If
                Else
                End If

            End If

        End With

        RefreshBotDisplay(True, False, 0, True, lngBotID, False)

PROC_EXIT:
        On Error Resume Next
        If Not frmEditBot Is Nothing Then frmEditBot.Dispose() : frmEditBot = Nothing
        objBot = Nothing
        ' The shared mobjEditUpdateStatus_Delegate field is cleared on every exit from this
        ' method.
        mobjEditUpdateStatus_Delegate = Nothing
        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Edits the selected job with frmSoloJob for SoloBot jobs and with frmDataJob for all other
    ''' types. The CJob is not updated in place. On OK, the old entry is removed from
    ''' mobjSession.Jobs and a new CJob with the same JobID is built from the dialog's values, saved
    ''' through MgrConfig and re-added under the same string key. Cancelling exits before the
    ''' removal, so the collection is untouched.
    ''' </summary>
    Public Sub DoCmd_EditJob()

        Dim frmDataJob As frmDataJob = Nothing
        Dim lngJobID As Integer = 0
        Dim strName As String = String.Empty
        Dim objSelectedJob As CJob = Nothing
        Dim frmSoloJob As frmSoloJob = Nothing
        Dim venmSelectedJobType As genmMgrJobType = genmMgrJobType.none
        Dim objJob As CJob = Nothing

        On Error GoTo PROC_ERR

        With ucGrid1
            objSelectedJob = CType(.GetRowTag(.SelectedRows.Item(0)), CJob)
            lngJobID = objSelectedJob.JobID
            venmSelectedJobType = objSelectedJob.JobType
        End With

        If venmSelectedJobType = genmMgrJobType.SoloBot Then

            frmSoloJob = New frmSoloJob
            With frmSoloJob
                .Session = mobjSession
                .Bots = mobjBots.Values.ToList
                .Mode = genmFormMode.Edit
                .Job = objSelectedJob

                .ShowDialog(Me)
                If .DialogResult <> DialogResult.OK Then GoTo PROC_EXIT

            End With

            mobjSession.Jobs.RemoveByKey(lngJobID.ToString)

            With frmSoloJob
                ' Solo jobs carry no data engine: the CJob gets Nothing for it, an empty database
                ' path and a source type of None.
                objJob = New CJob(.JobName, lngJobID, .Project, Nothing, .BotIDs)
                objJob.FullDatabasePath = String.Empty
                objJob.FullProjectPath = .ProjectPath
                objJob.SourceDatabaseType = genmDataSourceType.None
                objJob.Notes = .Notes
                objJob.JobType = .JobType
                ' Both validity flags are set True on the rebuilt job whenever the dialog returns
                ' OK, in both branches.
                objJob.IsValidDatabase = True
                objJob.IsValidJobProject = True
            End With

        Else

            frmDataJob = New frmDataJob
            With frmDataJob
                .Session = mobjSession
                .Bots = mobjBots.Values.ToList
                .Mode = genmFormMode.Edit
                .Job = objSelectedJob

                .ShowDialog(Me)
                If .DialogResult <> DialogResult.OK Then GoTo PROC_EXIT

            End With

            mobjSession.Jobs.RemoveByKey(lngJobID.ToString)

            With frmDataJob
                ' Data jobs take their data engine, database path and source type from frmDataJob.
                objJob = New CJob(.JobName, lngJobID, .Project, .DataEng, .BotIDs)
                objJob.FullDatabasePath = .DataPath
                objJob.FullProjectPath = .ProjectPath
                objJob.SourceDatabaseType = .SourceDataType
                objJob.Notes = .Notes
                objJob.JobType = .JobType
                objJob.IsValidDatabase = True
                objJob.IsValidJobProject = True
            End With

        End If

        ' A failed save is only traced. The rebuilt job is still added to mobjSession.Jobs below.
        If Not mobjSession.MgrConfig.SaveEditedJobValues(objJob) Then

            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "The Bots FAILED to be saved to FTManager.mdb.", 0, , True)

        End If

        ' The job is re-added under JobID.ToString, the same key RemoveByKey used, so job 7 goes
        ' back under "7".
        mobjSession.Jobs.Add(objJob.JobID.ToString, objJob)

        LoadJobs(True, False, 0, True, lngJobID, False)

PROC_EXIT:
        On Error Resume Next

        If Not frmSoloJob Is Nothing Then frmSoloJob.Dispose() : frmSoloJob = Nothing
        If Not frmDataJob Is Nothing Then frmDataJob.Dispose() : frmDataJob = Nothing

        objSelectedJob = Nothing
        objJob = Nothing

        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Edits the selected schedule item. The dialog receives the stored item itself. On OK, the
    ''' entry under its ScheduleID in mobjSession.ScheduleItems takes the dialog's ScheduleItem
    ''' through Copy, and the grid reloads with that key. In this method, lngJobID holds the
    ''' ScheduleID.
    ''' </summary>
    Public Sub DoCmd_EditScheduleItem()

        Dim frmEditSchedule As frmScheduleItemJob = Nothing
        Dim objScheduleItem As CScheduleItem = Nothing
        Dim lngJobID As Integer = 0
        Dim strName As String = String.Empty

        On Error GoTo PROC_ERR

        If mobjSession Is Nothing OrElse
                                    mobjSession.ScheduleItems Is Nothing Then GoTo PROC_EXIT

        If CType(mobjSession.CurrentUser.FTOPrefVal(genmFTO.AdminSkillLevel), genmExperienceLevel) = genmExperienceLevel.Advanced Then
            frmEditSchedule = New frmScheduleItemJob
        Else
            frmEditSchedule = New frmScheduleItemJob
        End If

        With ucGrid1
            objScheduleItem = CType(.GetRowTag(.SelectedRows.Item(0)), CScheduleItem)
            lngJobID = objScheduleItem.ScheduleID
            strName = objScheduleItem.ScheduleItemName
            'Launch the Edit FT Session Wizard.
            With frmEditSchedule
                .Session = mobjSession
                .Mode = genmFormMode.Edit
                .ScheduleItem = objScheduleItem

                .ShowDialog()
                ' Cancelling jumps to PROC_EXIT from inside both With blocks, skipping the copy
                ' and the reload.
                If .DialogResult <> DialogResult.OK Then GoTo PROC_EXIT

            End With

            With mobjSession.ScheduleItems
                .Item(lngJobID).Copy(frmEditSchedule.ScheduleItem)
            End With

            LoadScheduleItems(True, False, 0, True, lngJobID, False)

        End With

PROC_EXIT:
        On Error Resume Next

        If Not frmEditSchedule Is Nothing Then
            frmEditSchedule.Dispose()
            frmEditSchedule = Nothing
        End If

        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Opens the scan dialog, built with mobjServiceClient. On OK, each selected bot is added
    ''' through DoCmd_AddBot, which skips names already present and starts or extends the scan
    ''' thread for each bot. Trace entries record the bot count before and after, so with 3 selected
    ''' and 1 already known, the count rises by 2.
    ''' </summary>
    Public Sub DoCmd_FindBots()

        Dim frmScan As frmScan = Nothing
        Dim strSelectedBotComputerName As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim i As Integer

        On Error GoTo PROC_ERR

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod, 0)

        frmScan = New frmScan(mobjServiceClient)
        With frmScan
            .ControlCore = mobjSession
            .ShowDialog()
            If .DialogResult <> DialogResult.OK Then
            Else
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Number of selected Bots -> " & CStr(.SelectedBots.Count), 0)
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, ">>>> BEFORE adding the Selected Bots the Bot count is -> " & mobjBots.Count.ToString & ".", 0)

                ' SelectedBots is read by zero-based position while i runs from 1, so with 3
                ' selected bots, i = 1, 2, 3 reads items 0, 1, 2. Item1 is the computer name and
                ' Item2 the notes.
                For i = 1 To .SelectedBots.Count
                    strSelectedBotComputerName = .SelectedBots.Item(i - 1).Item1
                    strNotes = .SelectedBots.Item(i - 1).Item2
                    If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE adding Bot -> " & Chr(34) & strSelectedBotComputerName & Chr(34) & ".", 0)
                    ' Passing 1 as intTRACE_INDENT makes DoCmd_AddBot's trace items use indent 1
                    ' rather than this method's 0.
                    DoCmd_AddBot(strSelectedBotComputerName, strNotes, 1)
                    If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER adding Bot -> " & Chr(34) & strSelectedBotComputerName & Chr(34) & ".", 0)
                Next

                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "<<< AFTER adding the Selected Bots the Bot count is -> " & mobjBots.Count.ToString & ".", 0)
            End If


        End With

PROC_EXIT:
        On Error Resume Next

        ' The trace exit entry is written on every path, including cancel and after errors.
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod, 0)

        If Not frmScan Is Nothing Then frmScan.Dispose() : frmScan = Nothing

        Exit Sub

PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        MyPrintErr(MethodInfo.GetCurrentMethod, lngErrNbr, strErrDesc)
        Resume Next

    End Sub

#End Region

End Class
