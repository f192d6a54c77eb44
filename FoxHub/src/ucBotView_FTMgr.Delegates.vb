' Declares the bot view mode and the event and callback signatures of the bot view control, and
' handles events from its queue item collection and grid. A queue item run state change is acted
' on only when it concerns the control's current queue item while the view shows that item's bots,
' and is then handed to HandleQueueItemEvent on the UI thread. Grid right clicks below the header
' raise ShowContextMenu, and the grid's edit and delete buttons forward to DoCmd_EditBot and
' DoCmd_DeleteBot. Errors inside the handlers are logged through MyPrintErr and execution resumes
' at the following statement, so exceptions do not leave the handler.
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports DraroRa

Partial Public Class ucBotView_FTMgr
   Inherits UserControl

   '----------------------------------------------------------------------------------
   '----------------------------------------------------------------------------------
   '----------------------------------------------------------------------------------
   Public Enum menmBotViewMode
      ''' <summary>
      ''' Selects which bots the control lists; only QueueItem_Bots lets queue item run state
      ''' changes reach HandleQueueItemEvent.
      ''' </summary>
      Unknown
      All_Bots
      QueueItem_Bots
   End Enum
   '----------------------------------------------------------------------------------
   '----------------------------------------------------------------------------------
   Public Delegate Sub AllBotUserValidTestsCompleteEventHandler(intBotID As Integer)
   ''' <summary>
   ''' The sender is passed ByRef, so a handler can replace the reference held by the code raising
   ''' the event.
   ''' </summary>
   Public Delegate Sub ButtonClickedClickEventHandler(ByRef objSender As ucBotView_FTMgr, strButtonName As String, blnRight As Boolean)
   Private Delegate Sub GetStatusForBotsDelegate(intBotID As Integer)
   Public Delegate Sub PauseBotEventHandler(intBotID As Integer)
   Public Delegate Sub ResumeBotEventHandler(intBotID As Integer)
   Public Delegate Sub ScanBotsCompleteEventHandler()
   ''' <summary>
   ''' Raised by ucGrid1_MouseDown on a right click, with the point already in screen coordinates,
   ''' genmMgrView.Bots as the view and the number of selected grid rows.
   ''' </summary>
   Public Delegate Sub ShowContextMenuEventHandler(pntMouseLoc As Point, venmCurrentView As genmMgrView, intSelectedCount As Integer)
   Public Delegate Sub TestBotUserIsValidEventHandler(objBot As CBot)
   '----------------------------------------------------------------------------------
   '----------------------------------------------------------------------------------
   Private Sub mobjQueueItems_QueueItemRunStateChanged(sender As Object, e As CQueueItem) _
            Handles mobjQueueItems.QueueItemRunStateChanged
   'Revision:      0
   'Date:          03/04/2022
   'Reason:        FR_2022-01-18-1438 Need run state column to show the status codes/descriptions.
   'Method:        Private
   'Purpose:       Process Queue Item Status Change.
   '-----------------------------------------------------------------------------------------
   On Error GoTo Errorhandler
      ' Trace entry is written only when a diagnostics object exists and tracing is on; the
      ' matching exit is written at ExitProc.
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, Nothing, -1)
         End If
      End If
   
      ' Without a current queue item there is nothing to compare against; jumping to ExitProc
      ' keeps the exit trace paired with the entry.
      If mobjQueueItem Is Nothing Then GoTo ExitProc
      ' Events for other queue items, or any event while the mode is All_Bots or Unknown, are
      ' ignored. Example: with current item 12, an event for item 15 does nothing.
      If e.QueueItemID = mobjQueueItem.QueueItemID AndAlso mvenmBotViewMode = menmBotViewMode.QueueItem_Bots Then

         ' The event may arrive off the UI thread; Invoke runs HandleQueueItemEvent on the
         ' control's thread and waits, with an empty argument array because the Action takes no
         ' parameters.
         If InvokeRequired Then
            Dim d As New Action(AddressOf HandleQueueItemEvent)
            Invoke(d, New Object(-1) {})
         Else
            HandleQueueItemEvent()
         End If

      End If

   ExitProc:
   ' Errors from here on are ignored, so a failure while writing the exit trace cannot re-enter
   ' the error handler.
   On Error Resume Next

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, Nothing, -1)
         End If
      End If
      Exit Sub

   Errorhandler:
      Dim lngErrNum = Err.Number
      Dim strErr = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr, 0, genmTraceLineColor.DarkRed, -1)
         End If
      End If

      ' Resumes at the statement after the one that failed, so the method still falls through to
      ' ExitProc and writes its exit trace.
      Resume Next
   End Sub
   '-----------------------------------------------------------------------------------------
   Private Sub ucGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UcGrid1.MouseDown
      ' A disabled control ignores clicks; this check runs before any error handler is set.
      If Not Enabled Then Exit Sub
      On Error GoTo ErrorHandler
      ' Clicks within the header band are ignored, so column header clicks never open the context
      ' menu.
      If e.Y <= UcGrid1.HeaderHeight Then Exit Sub
      If e.Button = MouseButtons.Right Then
         RaiseEvent ShowContextMenu(UcGrid1.PointToScreen(e.Location), genmMgrView.Bots, UcGrid1.SelectedRows.Count)
      End If

   ExitProc:
      On Error Resume Next
      Exit Sub
   ErrorHandler:
      Dim lngErrNum = Err.Number
      Dim strErr = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
      Resume Next
   End Sub
   Private Sub ucGrid1_DeleteButtonClicked() Handles UcGrid1.DeleteClicked
      On Error GoTo Errorhandler
      ' The deletion is done by DoCmd_DeleteBot; an error it raises is traced in dark red,
      ' printed, and execution then resumes after this call.
      DoCmd_DeleteBot()
   ExitProc:
      On Error Resume Next
      Exit Sub
   Errorhandler:
      Dim lngErrNum = Err.Number
      Dim strErr = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr, 0, genmTraceLineColor.DarkRed, -1)
         End If
      End If
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
      Resume Next
   End Sub
   Private Sub ucGrid1_EditButtonClicked() Handles UcGrid1.EditClicked
      On Error GoTo Errorhandler
      ' Editing is done by DoCmd_EditBot, with errors traced and printed in the same order as for
      ' deletion.
      DoCmd_EditBot()
   ExitProc:
      On Error Resume Next
      Exit Sub
   Errorhandler:
      Dim lngErrNum = Err.Number
      Dim strErr = Err.Description
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr, 0, genmTraceLineColor.DarkRed, -1)
         End If
      End If
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
      Resume Next
   End Sub
   '----------------------------------------------------------------------------------
   Private Sub UcGrid1_SelectionChangedByDoubleClick(intRowNumber As Integer) Handles UcGrid1.SelectionChangedByDoubleClick
   'Revision:      01
   'Date:          06/13/2023
   'Reason:        FR_2022-05-16-1818 Change edit bot to double click
   '----------------------------------------------------------------------------------
   On Error GoTo Errorhandler
      If Not Enabled Then GoTo ExitProc
   
   ExitProc:
      On Error Resume Next
      Exit Sub
   Errorhandler:
      Dim lngErrNum = Err.Number
      Dim strErr = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
      Resume Next
   End Sub
   '----------------------------------------------------------------------------------
End Class
