Imports System.Reflection
Imports System.Threading
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports DraroRa

Partial Public Class ucBotView_FTMgr
   Inherits System.Windows.Forms.UserControl

#Region "Controls"
#End Region

#Region "Private Constants"

   'Used when user clicks the "Return to Active" ImageButton, or when a Bot 
   ' completes a Queue ITem and then it returns to the Running display.
#End Region

#Region "Private Variables"

   'An instance of the CQueueItem that is currently showing in the Bot View, 
   ' if the Bot View is showing a Queue Item.

   'CodeReady 9/19/2018:  Used for resetting stopped (with error) bots back to the ready state.
   'Used for passing the List(of CBot) to the ThreadWorker_ResetStoppedBots subroutine.

   'DoCmd_GetStatusesForBotsInBotView was using this before converting to the NEW, 
   ' in-grid update process introduced with ucTools.  
   'Used to track the display for the Bot, RUN or SCHEDULED BOTS....
   'List of Bot Users to display in a MsgBox, if necessary...
   'Used so that when the Bot View first loads and lands on any of the "WORKING" enumeration values
   ' ShowQueueItem gets set to TRUE, then it displays the Queue Item view.
   'CodeReady:  12/7/2019
#End Region

#Region "Private Objects"
#End Region

#Region "Public Events"

#End Region

#Region "Public Sub Routines"
   Public Sub DoCmd_FindBots()
      'Purpose: To open the Selection Form from which the user finds PCs to add as Bots.

      Dim objFrmScan As frmScan
      Dim strBotComputerName As String = String.Empty
      Dim strBotIPAddress As String = String.Empty
      Dim strDatabaseName As String = String.Empty
      Dim intBotCount As Integer

      On Error GoTo PROC_ERR
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
      End If

      objFrmScan = New FoxHub.frmScan(mobjServiceClient)
      With objFrmScan
         .ControlCore = mobjSession
         .ShowDialog()

         ' Only OK adds bots. Cancelling or closing the scan form adds none.
         If .DialogResult <> Windows.Forms.DialogResult.OK Then
            'Nothing was selected...
         Else
            If mobjDiag IsNot Nothing Then
               If mobjDiag.IsTraceOn = True Then
                  mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                "Number of selected Bots -> " & .SelectedBots.Count)

                  mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                         ">>> BEFORE adding the Selected Bots the Bot count is -> " & mobjBots.Count.ToString & ".")
               End If
            End If

            ' SelectedBots is zero-based while the counter starts at 1, hence the -1. Item1 is the
            ' computer name and Item2 the IP address.
            For intBotCount = 1 To .SelectedBots.Count
               strBotComputerName = .SelectedBots(intBotCount - 1).Item1
               strBotIPAddress = .SelectedBots(intBotCount - 1).Item2
               If mobjDiag IsNot Nothing Then
                  If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                        "BEFORE adding Bot -> " & Chr(34) & strBotComputerName & Chr(34) & ".")
               End If
               ' Every bot from the scan is added as genmWindowsUser.CORP_Service.
               ' GetStatusForBots only tests CORP_User bots, so these are not tested there.
               DoCmd_AddBot(strBotComputerName, strBotIPAddress, "", genmWindowsUser.CORP_Service, 1, 0)
               If mobjDiag IsNot Nothing Then
                  If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                        "AFTER adding Bot -> " & Chr(34) & strBotComputerName & Chr(34) & ".")
               End If
            Next intBotCount

            If mobjDiag IsNot Nothing Then
               If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                     "<<< AFTER adding the Selected Bots the Bot count is -> " & mobjBots.Count.ToString & ".")
            End If
         End If
      End With

PROC_CLOSE:
      ' Cleanup runs with errors ignored, so a failure here cannot jump back into PROC_ERR.
      On Error Resume Next
      If objFrmScan IsNot Nothing Then
         ' The scan form is closed on both the OK path and the cancel path.
         objFrmScan.Close()
         objFrmScan.Dispose()
         objFrmScan = Nothing
      End If
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
         End If
      End If
      Exit Sub

PROC_ERR:
      Dim intErrNumber As Integer = Err.Number
      Dim strErrDescription As String = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      ' Resume Next continues with the statement after the one that failed. An error while adding
      ' one bot is logged and the loop goes on with the next bot.
      Resume Next
   End Sub

   Public Sub DoCmd_RefreshBotStateOnLoad(ByRef objBot As CBot)
      'Purpose:  to refresh the two Bot State columns (STATUS and DETAILS) of a
      ' bot when the Bot View is loaded. 

      Dim lngRowLoop As Integer = 0
      Dim strBotState As String = String.Empty
      Dim strBotState_Detail As String = String.Empty

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      ' Only the running and scheduled bot views show bot rows. In other views there is nothing to
      ' update.
      If Not (mvenmCurrentView = genmMgrView.BotView_BotsRunning OrElse
         mvenmCurrentView = genmMgrView.BotView_BotsScheduled) Then
         Exit Sub
      End If

      With UcGrid1
         ' Grid rows are numbered from 1. Each row tag holds the CBot for that row.
         For lngRowLoop = 1 To .RowCount
            ' Rows are matched by BotID rather than by object reference, so a different CBot
            ' instance for the same bot still finds its row.
            If objBot.BotID <> CType(.GetRowTag(lngRowLoop), CBot).BotID Then
               'This is NOT the Bot row.
               Continue For
            End If
            strBotState = mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState)
            strBotState_Detail = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)
            ' Columns are found by key, so the status and detail cells stay correct if the column
            ' order changes.
            .SetCellText(lngRowLoop, .ColumnNoByColumnKey(mstrCOLUMN_KEY_STATUS), strBotState)
            .SetCellText(lngRowLoop, .ColumnNoByColumnKey(mstrCOLUMN_KEY_DETAILS), strBotState_Detail)
            ' Only the first matching row is updated, which relies on one row per bot.
            Exit For
         Next
      End With

      On Error Resume Next
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub ResetBotView()
      'Purpose:  Reset the Bot View (ucBotsView_FTMgr) by clearing objects and 
      ' initializing variables.

      On Error GoTo PROC_ERR
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0)
      End If

      ' The header text and ID are cleared so the next queue item shown does not inherit the
      ' previous values.
      mstrQueueItemHeaderText = ""
      mintQueueItemID = 0

      ' With the mode back at Unknown, DoCmd_ReturnToRunningView does nothing until the view
      ' enters QueueItem_Bots again.
      Me.mvenmBotViewMode = menmBotViewMode.Unknown

      ' The hot spot list and name map are cleared but never created here, so they stay Nothing if
      ' they were never created.
      If mlstbuttonHotSpots IsNot Nothing AndAlso mlstbuttonHotSpots.Count > 0 Then
         mlstbuttonHotSpots.Clear()
      End If
      If mdicButtonNames IsNot Nothing AndAlso mdicButtonNames.Count > 0 Then
         mdicButtonNames.Clear()
      End If

      ' The child view is reset before the reference to the queue item is dropped.
      ucQueueItemView1.Reset()
      mobjQueueItem = Nothing
      If mobjQueueItem IsNot Nothing Then
         If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                 "Reference to the CQueueItem object FAILED to be removed.",
                                 , , True, genmTraceLineColor.Orange, True)
         End If
      End If

PROC_CLOSE:
      On Error Resume Next
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0)
         End If
      End If
      Exit Sub

PROC_ERR:
      Dim intErrNumber As Integer = Err.Number
      Dim strErrDescription As String = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub DoCmd_ResetStoppedBots()
      'Purpose: User wants to reset Bot(s) that have stopped because of an exception or user controlled
      ' "Stopping" action, BEFORE the Bot's ServiceWorker shuts down.  If the Bot ServiceWorker is shutdown
      ' this action will NOT work!!

      On Error GoTo PROC_ERR

      Dim intIndex As Integer
      Dim lngSelectRow As Long
      Dim lstSelectedRows As New List(Of Integer)
      Dim objCBot As CBot = Nothing

      If Not (mvenmCurrentView = genmMgrView.BotView_BotsRunning OrElse
         mvenmCurrentView = genmMgrView.BotView_BotsScheduled) Then
         If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                 "The Bot View is not Displayed, Exit!!")
         End If
         Exit Sub
      End If
      ' Each call gets a new list that only its own worker reads, so a reset that is still
      ' running keeps its list while this selection is gathered.
      mlstBotsToReset = New List(Of CBot)

      'Change all of the selected Bots to BotRunState.Resetting.
      With UcGrid1
         Dim i As Integer
         For intIndex = 0 To .SelectedRows.Count - 1

            objCBot = CType(.GetRowTag(.SelectedRows(intIndex)), CBot)
            If mobjDiag IsNot Nothing Then
               If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                     "Adding Bot " & objCBot.BotComputerName &
                                     " to mlstBotsToReset, Setting to BotRunState.Resetting. List index -> " & intIndex.ToString &
                                     " Grid Row number = " & .SelectedRows(intIndex).ToString)
            End If
            ' The state is set before the worker starts, so the UpdateGrid call below already
            ' shows these bots as Resetting.
            objCBot.BotRunState = genmBotRunState.Resetting
            ' Row numbers are copied before UpdateGrid so the selection can be applied again after
            ' the grid is redrawn.
            lstSelectedRows.Add(.SelectedRows(intIndex))
            mlstBotsToReset.Add(objCBot)
         Next intIndex
         UpdateGrid(False, -1)

         If .SelectedRows.Count <> 0 Then  'CodeRepair:  10/8/2021:  __COUNT__CHANGED
            .SelectedRows.Clear()
         End If
         For i = 0 To lstSelectedRows.Count - 1
            .AddToSelectedRowList(lstSelectedRows(i), True)
            If mobjDiag IsNot Nothing Then
               If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                                       "Aft ucItemsView_FTMgr1.RefreshView(True) Selected Bot " & i.ToString & " = " & lstSelectedRows(i).ToString)
            End If
         Next i
      End With

      'Bot View is highly likely to show a Queue Item or 2 in the Stopped state.
      ' Each selection is reset by a worker of its own, which is handed this call's list; a
      ' worker that is still running goes on with its own bots.
      mobjResetBotThread = New Thread(AddressOf ThreadWorker_ResetStoppedBots)
      'CodeTrace 10/16/2018
      mobjResetBotThread.Name = "UcBotsView_mobjResetBotThread"
      ' As a background thread it does not keep the process alive when the hub exits.
      mobjResetBotThread.IsBackground = True
      ' The apartment state must be set before Start; setting it afterwards throws.
      mobjResetBotThread.SetApartmentState(ApartmentState.STA)
      mobjResetBotThread.Start(mlstBotsToReset)

PROC_CLOSE:
      On Error Resume Next
      If objCBot IsNot Nothing Then
         objCBot = Nothing
      End If
      If lstSelectedRows IsNot Nothing Then
         lstSelectedRows = Nothing
      End If
      Exit Sub

PROC_ERR:
      Dim intErrNumber As Integer = Err.Number
      Dim strErrDescription As String = Err.Description
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub DoCmd_RestartBot()
      'Purpose:  Just for testing on my bots, this Restarts a Bot... The ServiceWorker for the Bootstrap connect and 
      ' then disconnect.

      Dim intBotID As Integer = 0
      Dim strError As String = String.Empty
      Dim objBot As CBot = Nothing

      On Error GoTo PROC_ERR

      Dim intErrNumber As Integer
      Dim strErrDescription As String

      With UcGrid1
         ' Only the first selected row is used. With no selection the lookup raises an error,
         ' which goes to PROC_ERR.
         objBot = .GetRowTag(.SelectedRows(0))
         intBotID = objBot.BotID
         ' The status cell is addressed as column 2 here, not by key. Only a connection error
         ' message is replaced.
         If .GetCellText(.SelectedRows(0), 2).Contains("CONNECTION ERROR:") Then
            .SetCellText(.SelectedRows(0), 2, "RECONNECTING")
         End If
      End With

      With mobjBots
         ' Only a Working bot is moved to Reconnecting in mobjBots. For any other state only the
         ' grid text may change.
         If .Item(intBotID).BotRunState = genmBotRunState.Working Then
            .Item(intBotID).BotRunState = genmBotRunState.Reconnecting
         End If
      End With

      On Error Resume Next
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub DoCmd_ReturnToRunningView()
      'Purpose:  User clicked the Return to Active ImageButton on the Bot View, when the 
      ' displayed Queue Item is Completed.

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      ' This only acts while a queue item is displayed. ResetBotView sets the mode to Unknown, so
      ' a second click is ignored.
      If mvenmBotViewMode <> menmBotViewMode.QueueItem_Bots Then
         Exit Sub
      End If
      ' The view is reset before the event is raised, so handlers see it already cleared.
      ResetBotView()

      RaiseEvent ButtonClickedClick(Me, mstrRETURNTORUVIEW, False)
      On Error Resume Next
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub DoCmd_ShowBotDetails()
      'Purpose:  Want to view various details that can help identify the current state of the Bot. I.E. a better
      ' understanding of what is happening at that very moment.

      Dim strBotState_Detail As String = String.Empty
      Dim objCBot As CBot = Nothing
      Dim objFrmDiag_ExceptionDetails As frmDiag_Details_FTMgr = Nothing

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      objFrmDiag_ExceptionDetails = New frmDiag_Details_FTMgr
      With UcGrid1
         ' Details are shown for the first selected row only.
         objCBot = CType(.GetRowTag(.SelectedRows(0)), CBot)
      End With

      With objFrmDiag_ExceptionDetails
         .Session = mobjSession
         .Bot = objCBot
         .DetailsType = FOXEnum.genmMgrFrmDiagDetailsType.BotDiagnostics
         ' Show(Me) opens a modeless form owned by this control. Clearing the local variable
         ' afterwards leaves the form open.
         .Show(Me)
      End With

      On Error Resume Next
      objFrmDiag_ExceptionDetails = Nothing

      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Public Sub GetStatusForBots(ByVal intBotIDParam As Integer)
      'Purpose:  This Sub Routine uses the same code the Scanner uses to check if the Bots have the 
      ' user token... once this program is up and running should always have ther right token, and 
      ' users should not be able to changed their password...

      Dim intCurrentThreadID As Integer = Thread.CurrentThread.ManagedThreadId
      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), , , intCurrentThreadID)
      End If

      ' A new list is made on each call, so results from an earlier check are dropped.
      mlstInvalidUsersForBots = New List(Of Integer)

      For Each objBot In mobjBots.Values
         ' -1 means every bot. Any other value limits the check to that BotID.
         If intBotIDParam <> -1 Then
            If intBotIDParam <> objBot.BotID Then
               Continue For
            End If
         End If

         ' Only CORP_User bots raise TestBotUserIsValid. CORP_Service bots are skipped.
         If objBot.WindowsUser = genmWindowsUser.CORP_User Then
            RaiseEvent TestBotUserIsValid(objBot)

         End If
      Next objBot

      'Raised when the last step is complete which for now is just one... 
      ' I.E. the End of Thread_TestBotUser_GetStatus... 
      RaiseEvent AllBotUserValidTestsComplete(intBotIDParam)

PROC_CLOSE:
      On Error Resume Next
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), , , intCurrentThreadID)
      End If
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

#End Region

#Region "Private Function Routines"
   Private Function RefreshBotView(ByVal venmRunState As genmBotRunState) As Boolean
      'Purpose: To force a refresh of the Bot View / Bot Display GRID when the run state of a Bot changes.
      ' If the Bot View is currently showing Bots then those Bots stay displayed.  However, when there 
      ' are Bots working on a Queue Item, then their GRID display is replaced by the display of the 
      ' QueueItem.  I do not want that to happen after every Bot finishes a Queue Item since the GRID 
      ' display of Bots is significantly different from the Queue View.  This sub makes sure that the 
      ' GRID display is appropriate more or less in REAL TIME (depending on when the Hub is processing 
      ' events.

      Dim blnModeChange As Boolean = False

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      RefreshBotView = False

      ' Transitional states force the queue item display on. Settled states recompute it from
      ' IsBotWithOwnerQueueItem.
      Select Case venmRunState
         Case genmBotRunState.Assigning, genmBotRunState.Reconnecting, genmBotRunState.Resuming,
                 genmBotRunState.Unknown, genmBotRunState.Stopping
            ' The flag only moves from False to True here, so a run of transitional events redraws
            ' the grid at most once.
            If mblnShowQueueItem = False Then
               mblnShowQueueItem = True
               ' The flag still changes when another view is showing. Only the grid redraw is
               ' limited to the two bot views.
               If mvenmCurrentView = genmMgrView.BotView_BotsRunning OrElse
                  mvenmCurrentView = genmMgrView.BotView_BotsScheduled Then
                  UpdateGrid(False, -1)
                  blnModeChange = True
               End If
            End If
         Case genmBotRunState.Ready, genmBotRunState.Exception,
                 genmBotRunState.Working, genmBotRunState.Complete,
                 genmBotRunState.Warning, genmBotRunState.Stopped
            Dim blnPreviousValue As Boolean = mblnShowQueueItem
            mblnShowQueueItem = IsBotWithOwnerQueueItem()
            ' The grid is redrawn only when the recomputed value differs from the previous one.
            If mblnShowQueueItem <> blnPreviousValue Then
               If mvenmCurrentView = genmMgrView.BotView_BotsRunning OrElse
                  mvenmCurrentView = genmMgrView.BotView_BotsScheduled Then
                  UpdateGrid(False, -1)
                  blnModeChange = True
               End If
            End If
         ' States not listed, such as Resetting, leave both the flag and the grid unchanged.
         Case Else
            'Do nothing...
      End Select

      ' True means the grid was fully redrawn because the display mode changed.
      RefreshBotView = blnModeChange

      On Error Resume Next
      Exit Function

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Function
#End Region

#Region "Friend Sub Routines"

   Public Sub RefreshBotViewAfterQueueItemComplete(ByVal lstBots As List(Of Integer))

      'If QueueItems still exist then the Owned Bots might come and go from the Queue Item 
      ' display depending on the Bot Run State... Refer to mblnShowQueueItem.

      On Error GoTo PROC_ERR

      Dim intErrNumber As Integer
      Dim strErrDescription As String
      Dim intBotID As Integer

      ' Complete takes the settled branch of RefreshBotView. False means no full redraw happened,
      ' so each listed bot is refreshed one by one. True means the redraw already covered them.
      If RefreshBotView(genmBotRunState.Complete) = False Then
         If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod,
                                                                    "There ARE QueueImtes that own Bots")
         End If
         'When the Bot View is displaying the Bots Queue THEN the Bots
         ' are on the Bots View display and when a Queue ITem is completed then 
         ' that Bot needs to run idependently so the Bot View would need to show 
         ' that Bot... just incase they are not still in the View.
         For Each intBotID In lstBots
            'CodeUpd 7/28/2020 Much simplified (SimRun, Complete, LockedOut, Exception?)
            'CodeRepair:  Changed Event_UpdateBotDisplay() to 'Event_RefreshBotDisplay()' 11/19/2018
            Event_RefreshBotDisplay(intBotID)
            If mobjDiag IsNot Nothing Then
               If mobjDiag.IsTraceOn = True Then
                  mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Call Event_RefreshBotDisplay(intBotID) for -> Bot(" & intBotID.ToString & ")")
               End If
            End If
         Next
      Else
      'Bot is leaving the Queue Item display
      End If

PROC_CLOSE:
      On Error Resume Next
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

   Private Sub RefreshBotStatus(ByVal objBot As CBot)
      'Purpose:       Checks to see if a bot is available and updates it's status appropriately.
      ' P1. Bot is Available.

      On Error GoTo PROC_ERR

      Dim intErrNumber As Integer
      Dim strErrDescription As String

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
      End If

      ' RefreshBotStatus changes nothing unless the running or scheduled bot view is showing,
      ' because DoCmd_RefreshBotStateOnLoad exits otherwise.
      DoCmd_RefreshBotStateOnLoad(objBot)

      On Error Resume Next
PROC_CLOSE:
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
      End If
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

#End Region

#Region "Public Function Routines"
   ''' <summary>
   ''' This sub queries for QueueItems that own this Bot (vs a general queue item from the DB Files) with run pending... 
   ''' </summary>
   Public Function TestIfBotHasUpcomingWork(ByVal objBot As CBot) As Boolean
      ' Despite the name, the result is the user's answer. It is True only when the delete is
      ' confirmed with Yes. Finding upcoming work only changes the wording of the warning.
      Dim blnSignalAdmin As Boolean
      Dim intBotID As Integer = 0
      Dim intJobID As Integer = 0
      Dim intScheduleItemID As Integer = 0
      Dim intTriggerItemID As Integer = 0
      Dim intQueueItemsCount As Integer = 0
      Dim intSchedulerJobsCount As Integer = 0
      Dim intTriggerJobsCount As Integer = 0
      Dim intJobsCount As Integer = 0 'Potential Banked Minutes from Schedule Item Runs.
      Dim strJobName As String = String.Empty
      Dim strJobName_Trig As String = String.Empty
      Dim objQueueItem As CQueueItem = Nothing
      Dim objJob As CJob = Nothing
      Dim objScheduleItem As CScheduleItem = Nothing
      Dim objTriggerItem As CTriggerItem = Nothing

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      TestIfBotHasUpcomingWork = False

      For Each objQueueItem In mobjSession.QueueItems.Values
         ' Queue items in Complete or Fail never count. Every other run state counts, including
         ' ones that have not started.
         If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Complete OrElse
            objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Fail Then
            'Not an upcoming run queue item...
            Continue For
         End If
         For Each intBotID In objQueueItem.BotIDs
            ' Exit For counts each queue item at most once per bot, even if the bot ID appears
            ' twice in BotIDs.
            If intBotID = objBot.BotID Then
               intQueueItemsCount += 1
               Exit For
            End If
         Next
      Next
      For Each objJob In mobjSession.Jobs.Values
         For Each intBotID In objJob.BotIDs
            If intBotID = objBot.BotID Then
               'If the Job is owned by the Bot and has a schedule item that will run 
               ' in the future, then the Bot has work...
               intJobID = objJob.JobID
               strJobName = objJob.JobName
               intSchedulerJobsCount += 1
               ' The schedule and trigger scans run once for every job the bot owns. A schedule
               ' item listing two owned jobs therefore counts twice, but any count above zero
               ' gives the same warning.
               For Each objScheduleItem In mobjSession.ScheduleItems.Values
                  ' Only schedule items whose next recurring run is later than Now count as
                  ' upcoming work.
                  If objScheduleItem.GetNextRecurringRunDate > Now Then
                     For Each intScheduleItemID In objScheduleItem.JobIDs.Values
                        If intScheduleItemID = intJobID Then
                           intJobsCount += 1
                           Exit For
                        End If
                     Next
                  End If
               Next

               For Each objTriggerItem In mobjSession.TriggerItems.Values
                  ' Trigger items are matched by job name, not job ID. Any two jobs with the same
                  ' name match the same trigger item.
                  For Each strJobName_Trig In objTriggerItem.JobIDs.Values
                     If strJobName_Trig = strJobName Then
                        intTriggerJobsCount += 1
                        Exit For
                     End If
                  Next
               Next
            End If
         Next
      Next

      If intQueueItemsCount > 0 OrElse intJobsCount > 0 OrElse intTriggerJobsCount > 0 Then
         blnSignalAdmin = True
      End If

      If blnSignalAdmin Then
         ' vbDefaultButton2 makes No the default button, so pressing Enter keeps the bot.
         ' Answering No jumps to PROC_CLOSE with the result still False.
         If MsgBox("This bot is currently set to handle upcoming work." & vbCrLf &
                   "Are you sure you want to delete bot named " & Chr(34) & objBot.BotComputerName & Chr(34) & "?",
                   vbYesNo + vbCritical + vbDefaultButton2,
                   "Warning") <> vbYes Then
            'We are NOT going to delete the Bot, therefore exit this test...
            GoTo PROC_CLOSE
         End If
      Else
         If MsgBox("Are you sure you want to delete bot named " & Chr(34) & objBot.BotComputerName & Chr(34) & "?",
                   vbYesNo + vbCritical + vbDefaultButton2,
                   "Warning") <> vbYes Then
            GoTo PROC_CLOSE
         End If
      End If

      TestIfBotHasUpcomingWork = True

PROC_CLOSE:
      On Error Resume Next
      If objQueueItem IsNot Nothing Then
         objQueueItem = Nothing
      End If
      If objJob IsNot Nothing Then
         objJob = Nothing
      End If
      If objScheduleItem IsNot Nothing Then
         objScheduleItem = Nothing
      End If
      If objTriggerItem IsNot Nothing Then
         objTriggerItem = Nothing
      End If
      Exit Function

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Function

   Public Sub UpdateBotView()
      'Purpose:  Replacement for the RefreshView Function...

      Dim lngSelectedRowsIndex As Long
      Dim lngSelectedRowsCount As Long
      Dim lngRowLoop As Long
      Dim lngSelectedRow As Long
      Dim objBot As CBot
      Dim objQueueItem As CQueueItem = Nothing

      On Error GoTo PROC_ERR
      Dim intErrNumber As Integer
      Dim strErrDescription As String

      With UcGrid1
         lngSelectedRowsCount = .RowCount

         If .SelectedRows.Count > 0 Then
            lngSelectedRow = .SelectedRows(0)
         Else
            'Nothing is selected...
         End If
         ' UpdateGrid with -1 redraws the whole grid, as the other callers in this control do.
         UpdateGrid(False, -1)
      End With

      On Error Resume Next
      Exit Sub

PROC_ERR:
      intErrNumber = Err.Number
      strErrDescription = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(),
                                                                intErrNumber,
                                                                strErrDescription)
      End If
      MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
      Resume Next
   End Sub

#End Region

End Class
