' Implements undoable edits to a task's action list: inserting a batch of actions, replacing one
' edited action, and switching the email connection letter on chosen actions. Each constructor
' captures what its command needs, such as copies of actions, target lines or previous values.
' Execute applies the change and Undo reverses it from that captured state, so Undo expects a
' prior Execute on the same object. Insertions and deletions shift the pointers held by the
' project's TestStack and LiveStack so they keep addressing the same actions. Execute and Undo
' also rebuild the list of lines to select afterwards. Every method logs runtime errors through
' MyPrintErr and then resumes at the next statement instead of stopping.
Imports FOXEnum
Imports FOXDiag

Partial Public Class CCommand

  Partial Friend Class CAddActionsCommand
    Implements CCommand.IActionCommand

    ''' <summary>
    ''' Builds a command that inserts copies of lstActions into objTask at consecutive lines and
    ''' removes them on Undo. Each action is copied into a new CAction here, and Execute inserts
    ''' copies of those copies, never the caller's objects. When blnCopyGUIDs is False, each If,
    ''' Loop, mouse press and mouse move gets a fresh pairing GUID. lstMouseSequenceTasks is
    ''' searched once for each mouse move action.
    ''' </summary>
    Friend Sub New(objProject As CProject, objTask As CTask, lstActions As List(Of CAction), intLocation As Integer,
                   blnCopyGUIDs As Boolean, Optional blnAdjustActionPointers As Boolean = True, Optional lstMouseSequenceTasks As List(Of CTask) = Nothing)
      Dim objAction As CAction
      Dim thisActionInfo As CCommand.structActionInfo
      Dim objWin32Helper As FOXWin32.CWin32Helper
      Dim strOldGUID As String
      Dim strNewGUID As String
      Dim intActionCtr As Integer

      ' Any runtime error jumps to ERROR_HANDLER, which logs it and resumes after the failing
      ' statement, so one failing action does not end the loop.
      On Error GoTo ERROR_HANDLER
      objWin32Helper = New FOXWin32.CWin32Helper

      Me.mobjProject = objProject
      Me.mobjTask = objTask
      Me.mdictActionInfo = New Dictionary(Of CCommand.structActionInfo, CAction)
      mblnAdjustActionPointers = blnAdjustActionPointers

      For intActionCtr = 0 To lstActions.Count - 1 Step 1
        objAction = New CAction
        ' The second argument decides whether the copy keeps the source GUID. The key built next
        ' records the copy's GUID, which Undo uses to delete the inserted action.
        objAction.Copy(lstActions(intActionCtr), blnCopyGUIDs, True, False)
        thisActionInfo = New CCommand.structActionInfo
        thisActionInfo.strActionGUID = objAction.GUID
        thisActionInfo.strTaskGUID = objTask.TaskGUID
        ' Positions run consecutively from one after intLocation but never more than one past the
        ' end of the project's current task, counting the actions of this batch already placed.
        ' Example: intLocation 4 and a current task of 3 actions gives 4, then 5, then 6.
        thisActionInfo.intIndex = Math.Min(intLocation + 1, objProject.CurrentTask.ActionCount + intActionCtr + 1)
        If objAction.ActionType = genmAction.actMouseMove Then
          'if this is a "Move Mouse To Position" action, we need to find its mouse sequence task so that when "Redo"
          'is selected from the UI, the mouse sequence task can be added back together with the action
          For nidx As Integer = 0 To lstMouseSequenceTasks.Count - 1
            ' The match uses the source action's SEQGUID, read before any new GUID is assigned
            ' below, so the task found is the one the source action refers to.
            If lstMouseSequenceTasks(nidx).TaskGUID = lstActions(intActionCtr).ExtProp.Value("SEQGUID").ToString() Then
              thisActionInfo.objMouseSequenceTask = lstMouseSequenceTasks(nidx)
              Exit For
            End If
          Next
        End If
        ' A connection referenced by letter that is still temporary is flagged in the key. Execute
        ' then makes it permanent and Undo makes it temporary again. A missing letter property or
        ' an unknown connection leaves the flag False.
        Select Case objAction.TargetTechnology
          Case genmTechnology.actExcel
            If (objAction.ExtProp.PropertyExists("EXCELLETTER")) Then
              Dim strExcelConnectionID As String = ""
              strExcelConnectionID = objAction.ExtProp.Value("EXCELLETTER")
              Dim objExcelConnection As MibeVik.CExcelConnection = Nothing
              objExcelConnection = mobjProject.ExcelConnections.ExcelConnection(strExcelConnectionID)
              If (objExcelConnection IsNot Nothing AndAlso objExcelConnection.TempConnection) Then
                thisActionInfo.blnInitializedTempConnection = True
              End If
            End If
          Case genmTechnology.actAS400
            If (objAction.ExtProp.PropertyExists("HLLAPI_LETTER")) Then
              Dim strEmulatorConnectionID As String = ""
              strEmulatorConnectionID = objAction.ExtProp.Value("HLLAPI_LETTER")
              Dim objEmulatorConnection As FOXTechHllapi.CEmulatorConnection = Nothing
              objEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(strEmulatorConnectionID)
              If (objEmulatorConnection IsNot Nothing AndAlso objEmulatorConnection.TempConnection) Then
                thisActionInfo.blnInitializedTempConnection = True
              End If
            End If

          Case genmTechnology.actPDF
            If (objAction.ExtProp.PropertyExists("PDF_LETTER")) Then
              Dim strPDFConnectionID As String = ""
              strPDFConnectionID = objAction.ExtProp.Value("PDF_LETTER")
              Dim objPDFConnection As FOXTechPDF.CPdfConnection = Nothing
              objPDFConnection = mobjProject.PdfConnections.GetConnectionFromLetter(strPDFConnectionID)
              If (objPDFConnection IsNot Nothing AndAlso objPDFConnection.TempConnection) Then
                thisActionInfo.blnInitializedTempConnection = True
              End If
            End If
        End Select
        ' The entry is added before the pairing GUIDs are rewritten. The stored value is the same
        ' CAction reference, so the rewrites below still reach it.
        Me.mdictActionInfo.Add(thisActionInfo, objAction)
        ' intLocation advances with every action, so the next index is one higher, subject to the
        ' cap computed above.
        intLocation += 1

        ' With fresh GUIDs, each opening action gets a new pairing GUID, and matching partners
        ' later in lstActions are rewritten to it. Those partners are changed in the caller's list
        ' itself, so their copies, made in later iterations, already carry the new value. Only
        ' partners after the opening action in lstActions are rewritten.
        If Not (blnCopyGUIDs) Then
          If objAction.ActionType = genmAction.actIf Then
            strOldGUID = objAction.ExtProp.Value("IFGUID").ToString
            strNewGUID = objWin32Helper.GenerateGUID(True, False)

            objAction.ExtProp.SetValue("IFGUID", strNewGUID, True)
            ' From here objAction refers to items of lstActions, not to the copy, which was
            ' updated on the line above.
            For intIfIter As Integer = intActionCtr + 1 To lstActions.Count - 1 Step 1
              objAction = lstActions(intIfIter)
              If (objAction.ActionType = genmAction.actEnd_Of_If OrElse objAction.ActionType = genmAction.actElse) Then
                If objAction.ExtProp.Value("IFGUID").ToString = strOldGUID Then
                  objAction.ExtProp.SetValue("IFGUID", strNewGUID, True)
                End If
              End If
            Next
          ElseIf objAction.ActionType = genmAction.actLoop OrElse objAction.ActionType = genmAction.actBreak_Loop_Certain Then
            strOldGUID = objAction.ExtProp.Value("LOOPGUID").ToString
            strNewGUID = objWin32Helper.GenerateGUID(True, False)

            objAction.ExtProp.SetValue("LOOPGUID", strNewGUID, True)
            For intIfIter As Integer = intActionCtr + 1 To lstActions.Count - 1 Step 1
              objAction = lstActions(intIfIter)
              If (objAction.ActionType = genmAction.actEnd_Loop) Then
                If objAction.ExtProp.Value("LOOPGUID").ToString = strOldGUID Then
                  objAction.ExtProp.SetValue("LOOPGUID", strNewGUID, True)
                End If
              End If
            Next
          ElseIf objAction.ActionType = genmAction.actMousePress Then
            strOldGUID = objAction.ExtProp.Value("MOUSEBUTTONGUID").ToString
            strNewGUID = objWin32Helper.GenerateGUID(True, False)
            objAction.ExtProp.SetValue("MOUSEBUTTONGUID", strNewGUID, True)
            For idx As Integer = intActionCtr + 1 To lstActions.Count - 1 Step 1
              objAction = lstActions(idx)
              If (objAction.ActionType = genmAction.actMouseRelease) Then
                If objAction.ExtProp.Value("MOUSEBUTTONGUID").ToString = strOldGUID Then
                  objAction.ExtProp.SetValue("MOUSEBUTTONGUID", strNewGUID, True)
                End If
              End If
            Next

          ElseIf objAction.ActionType = genmAction.actMouseMove Then
            ' A mouse move's SEQGUID also becomes the GUID and name suffix of its sequence task.
            ' That task is the object held in the key, so Execute adds it under the new identity.
            ' Example: new GUID g gives the task name "Mouse Sequence g".
            strOldGUID = objAction.ExtProp.Value("SEQGUID").ToString

            strNewGUID = objWin32Helper.GenerateGUID(True, False)
            objAction.ExtProp.SetValue("SEQGUID", strNewGUID, True)
            thisActionInfo.objMouseSequenceTask.TaskGUID = strNewGUID
            thisActionInfo.objMouseSequenceTask.TaskName = "Mouse Sequence " & strNewGUID

          End If
        End If
      Next intActionCtr

      ' Normal exit: errors during cleanup are ignored.
      On Error Resume Next
      objWin32Helper = Nothing
      Exit Sub

' Err is read before MyPrintErr is called so that its number and text are captured. Resume Next
' then continues after the failing statement, inside the loop if that is where the error happened.
ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub

    ''' <summary>
    ''' Inserts a fresh copy of every captured action at its recorded index, keeping the recorded
    ''' GUID, so each Execute, including a redo after Undo, places new objects that Undo can still
    ''' find. It also refills the index list that Undo needs.
    ''' </summary>
    Friend Sub Execute() Implements CCommand.ICommand.Execute
      Dim objAction As CAction
      Dim thisKvp As KeyValuePair(Of CCommand.structActionInfo, CAction)

      On Error GoTo ERROR_HANDLER
      ' Reset on every run so a redo does not accumulate indexes from the previous Execute.
      mlstActionIndexesToBeSelected = New List(Of Integer)

      ' The constructor assigned the indexes consecutively, so inserting the entries in that order
      ' puts the batch in one block.
      For Each thisKvp In mdictActionInfo
        objAction = New CAction
        objAction.Copy(thisKvp.Value, True, True, False)

        ' Only connections that were temporary when the command was built are touched. Clearing
        ' TempConnection turns each into a regular connection while the action is in the task, and
        ' Undo restores the flag.
        If thisKvp.Key.blnInitializedTempConnection Then
          Select Case objAction.TargetTechnology
            Case genmTechnology.actExcel
              If (objAction.ExtProp.PropertyExists("EXCELLETTER")) Then
                Dim strExcelConnectionID As String = ""
                strExcelConnectionID = objAction.ExtProp.Value("EXCELLETTER")
                Dim objExcelConnection As MibeVik.CExcelConnection = Nothing
                objExcelConnection = mobjProject.ExcelConnections.ExcelConnection(strExcelConnectionID)
                If (objExcelConnection IsNot Nothing AndAlso objExcelConnection.TempConnection) Then
                  objExcelConnection.TempConnection = False
                End If
              End If
            Case genmTechnology.actAS400
              If (thisKvp.Value.ExtProp.PropertyExists("HLLAPI_LETTER")) Then
                Dim strEmulatorConnectionID As String = ""
                strEmulatorConnectionID = thisKvp.Value.ExtProp.Value("HLLAPI_LETTER")
                Dim objEmulatorConnection As FOXTechHllapi.CEmulatorConnection = Nothing
                objEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(strEmulatorConnectionID)
                If (objEmulatorConnection IsNot Nothing AndAlso objEmulatorConnection.TempConnection) Then
                  objEmulatorConnection.TempConnection = False
                End If
              End If

            Case genmTechnology.actPDF
              If (thisKvp.Value.ExtProp.PropertyExists("PDF_LETTER")) Then
                Dim strPDFConnectionID As String = ""
                strPDFConnectionID = thisKvp.Value.ExtProp.Value("PDF_LETTER")
                Dim objPDFConnection As FOXTechPDF.CPdfConnection = Nothing
                objPDFConnection = mobjProject.PdfConnections.GetConnectionFromLetter(strPDFConnectionID)
                If (objPDFConnection IsNot Nothing AndAlso objPDFConnection.TempConnection) Then
                  objPDFConnection.TempConnection = False
                End If
              End If
          End Select
        End If

        mobjTask.AddAction(objAction, thisKvp.Key.intIndex, True)
        ' The sequence task is added only for mouse move actions that found one in the
        ' constructor.
        If (thisKvp.Key.objMouseSequenceTask IsNot Nothing AndAlso objAction.ActionType = genmAction.actMouseMove) Then
          'create a new task for a mouse move action
          mobjProject.AddTaskObj(thisKvp.Key.objMouseSequenceTask, "", False, "", False)
        End If
        ' Blocked is worked out after insertion, once the action sits at its line in the task.
        objAction.Blocked = mobjProject.IsActionBlocked(objAction, mobjTask, Nothing, 0)
        If Me.mblnAdjustActionPointers Then
          Me.mobjProject.TestStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, thisKvp.Key.intIndex, mobjTask.ActionCount - 1, 1)
          Me.mobjProject.LiveStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, thisKvp.Key.intIndex, mobjTask.ActionCount - 1, 1)
        End If
        ' Recorded both for selection and for the pointer adjustment that Undo performs.
        Me.mlstActionIndexesToBeSelected.Add(thisKvp.Key.intIndex)
      Next

      On Error Resume Next
      objAction = Nothing
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub
    ''' <summary>
    ''' Reverses Execute using the index list it left behind. Stack pointers are adjusted first,
    ''' while the indexes still name the inserted lines. Then each action is deleted by GUID and its
    ''' sequence task is removed by name. Expects Execute to have run on this object.
    ''' </summary>
    Friend Sub Undo() Implements CCommand.ICommand.Undo
      Dim thisKvp As KeyValuePair(Of CCommand.structActionInfo, CAction)
      Dim intLineOfLastActionDeleted As Integer = 0

      On Error GoTo ERROR_HANDLER

      If Me.mblnAdjustActionPointers Then
        Me.mobjProject.TestStack.AdjustActionPtrsAfterDelete(mobjTask, mlstActionIndexesToBeSelected, False)
        Me.mobjProject.LiveStack.AdjustActionPtrsAfterDelete(mobjTask, mlstActionIndexesToBeSelected, False)
      End If
      Me.mlstActionIndexesToBeSelected = New List(Of Integer)
      For Each thisKvp In mdictActionInfo
        ' Temporary state is restored only for connections that this command made permanent.
        If thisKvp.Key.blnInitializedTempConnection Then
          Select Case thisKvp.Value.TargetTechnology
            Case genmTechnology.actExcel
              If (thisKvp.Value.ExtProp.PropertyExists("EXCELLETTER")) Then
                Dim strExcelConnectionID As String = ""
                strExcelConnectionID = thisKvp.Value.ExtProp.Value("EXCELLETTER")
                Dim objExcelConnection As MibeVik.CExcelConnection = Nothing
                objExcelConnection = mobjProject.ExcelConnections.ExcelConnection(strExcelConnectionID)
                If (objExcelConnection IsNot Nothing AndAlso Not objExcelConnection.TempConnection) Then
                  objExcelConnection.TempConnection = True
                End If
              End If
            Case genmTechnology.actAS400
              If (thisKvp.Value.ExtProp.PropertyExists("HLLAPI_LETTER")) Then
                Dim strEmulatorConnectionID As String = ""
                strEmulatorConnectionID = thisKvp.Value.ExtProp.Value("HLLAPI_LETTER")
                Dim objEmulatorConnection As FOXTechHllapi.CEmulatorConnection = Nothing
                objEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(strEmulatorConnectionID)
                If (objEmulatorConnection IsNot Nothing AndAlso Not objEmulatorConnection.TempConnection) Then
                  objEmulatorConnection.TempConnection = True
                End If
              End If

            Case genmTechnology.actPDF
              If (thisKvp.Value.ExtProp.PropertyExists("PDF_LETTER")) Then
                Dim strPDFConnectionID As String = ""
                strPDFConnectionID = thisKvp.Value.ExtProp.Value("PDF_LETTER")
                Dim objPDFConnection As FOXTechPDF.CPdfConnection = Nothing
                objPDFConnection = mobjProject.PdfConnections.GetConnectionFromLetter(strPDFConnectionID)
                If (objPDFConnection IsNot Nothing AndAlso Not objPDFConnection.TempConnection) Then
                  objPDFConnection.TempConnection = True
                End If
              End If
          End Select
        End If

        ' Deleting by GUID rather than by index keeps earlier deletions from shifting the target.
        mobjTask.DeleteSpecificAction(thisKvp.Key.strActionGUID)
        If thisKvp.Value.ActionType = genmAction.actMouseMove Then
          ' The task name may be the one set in the constructor when GUIDs were regenerated.
          mobjProject.DeleteTask(thisKvp.Key.objMouseSequenceTask.TaskName, False, False)
        End If
        intLineOfLastActionDeleted = thisKvp.Key.intIndex
      Next
      Me.mlstActionIndexesToBeSelected.Add(intLineOfLastActionDeleted - Me.mdictActionInfo.Count)

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub

  End Class

  ''' <summary>
  ''' Replaces one action with its edited version and swaps back on Undo. When an If changes its
  ''' COMPLEX setting, it also adds or removes the matching End If.
  ''' </summary>
  Friend Class CEditActionCommand
    Implements CCommand.IActionCommand

    Private mobjProject As CProject
    Private mobjTask As CTask
    ''' <summary>
    ''' Copies of the actions as they stood in the task before the edit, keyed by where they sit.
    ''' Execute deletes these and Undo reinserts them.
    ''' </summary>
    Private mdictBeforeActionInfo As Dictionary(Of CCommand.structActionInfo, CAction)
    ''' <summary>
    ''' Actions that Execute inserts and Undo deletes, mapped to their target lines: the edited
    ''' action and possibly a new End If.
    ''' </summary>
    Private mdictAfterActions As Dictionary(Of CAction, CCommand.structActionInfo)
    ''' <summary>
    ''' Lines inserted by the last Execute or Undo.
    ''' </summary>
    Private mlstActionIndexesToBeSelected As List(Of Integer)

    ''' <summary>
    ''' Returns the list itself, so the caller sees whatever the next Execute or Undo puts in it.
    ''' </summary>
    Friend Function GetSelection() As List(Of Integer)
      On Error GoTo ERROR_HANDLER

      Return mlstActionIndexesToBeSelected

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Function
    ''' <summary>
    ''' The interface members delegate to the Friend versions, so callers get the same values
    ''' through either.
    ''' </summary>
    Private Function GetActionSelection() As List(Of Integer) Implements CCommand.IActionCommand.GetActionSelection
      Return GetSelection()
    End Function
    Friend Function GetTask() As CTask
      On Error GoTo ERROR_HANDLER

      Return mobjTask

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Function

    Private Function GetTask1() As CTask Implements CCommand.IActionCommand.GetTask
      Return GetTask()
    End Function

    ''' <summary>
    ''' Classifies this command as an action change for the undo list.
    ''' </summary>
    Friend Function ItemType() As genmUndoItemType
      On Error GoTo ERROR_HANDLER

      Return genmUndoItemType.itmAction

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Function
    Private Function ItemType1() As genmUndoItemType Implements CCommand.ICommand.ItemType
      Return ItemType()
    End Function

    ''' <summary>
    ''' Takes the edited action and reads the unedited original from the task through their shared
    ''' GUID. The task must therefore still hold the original version when this command is built.
    ''' </summary>
    Friend Sub New(objProject As CProject, objTask As CTask, objActionAfterChanges As CAction)
      Dim objAction As CAction
      Dim thisActionInfo As CCommand.structActionInfo
      Dim intActionIndex As Integer

      On Error GoTo ERROR_HANDLER
      Me.mobjProject = objProject
      Me.mobjTask = objTask
      Me.mdictBeforeActionInfo = New Dictionary(Of CCommand.structActionInfo, CAction)
      Me.mdictAfterActions = New Dictionary(Of CAction, CCommand.structActionInfo)
      Me.mlstActionIndexesToBeSelected = New List(Of Integer)

      thisActionInfo = New CCommand.structActionInfo
      objAction = New CAction
      objAction.Copy(mobjTask.ActionByGUID(objActionAfterChanges.GUID), True, True, False)
      ' The original's line becomes the target for both the snapshot and the edited action, so
      ' each goes back at the same place.
      intActionIndex = objTask.GetLineNoFromActionGUID(objAction.GUID)
      thisActionInfo.strActionGUID = objAction.GUID
      thisActionInfo.strTaskGUID = objTask.TaskGUID
      thisActionInfo.intIndex = intActionIndex

      ' For If actions, IFGUID is kept as the pairing GUID and the COMPLEX flags of the two
      ' versions are compared.
      If objAction.ActionType = genmAction.actIf Then
        thisActionInfo.strPairedActionGUID = objAction.ExtProp.Value("IFGUID")
        Me.mdictBeforeActionInfo.Add(thisActionInfo, objAction)
        Me.mdictAfterActions.Add(objActionAfterChanges, thisActionInfo)
        Dim thisAfterActionInfo As CCommand.structActionInfo
        ' Equal flags mean only the If itself is swapped.
        If CBool(objActionAfterChanges.ExtProp.Value("COMPLEX")) <> CBool(objAction.ExtProp.Value("COMPLEX")) Then
          thisAfterActionInfo = New CCommand.structActionInfo
          Dim objAfterActionMatch As CAction = New CAction
          ' Turning COMPLEX on needs a new End If with the same IFGUID and the edited If's
          ' disabled and blocked state. It goes only into the after dictionary, so Undo deletes it
          ' and adds nothing in its place.
          If objActionAfterChanges.ExtProp.Value("COMPLEX") Then
            objAfterActionMatch = New CAction
            With objAfterActionMatch
              .ActionType = genmAction.actEnd_Of_If
              .Disabled = objActionAfterChanges.Disabled
              .ExtProp.CreateProperty("IFGUID", genmPropertyDataType.prpString, genmPropertyType.prpCustom, Nothing, Nothing, False)
              .ExtProp.SetValue("IFGUID", objActionAfterChanges.ExtProp.Value("IFGUID"), True)
              .Blocked = objActionAfterChanges.Blocked
            End With

            thisAfterActionInfo.strActionGUID = objAfterActionMatch.GUID
            thisAfterActionInfo.strTaskGUID = objTask.TaskGUID
            ' The line comes from the task's own search for where this If's End If belongs.
            thisAfterActionInfo.intIndex = objTask.GetIfActionsMatchingEndIfPosition(thisActionInfo.strPairedActionGUID)
            thisAfterActionInfo.strPairedActionGUID = objAfterActionMatch.ExtProp.Value("IFGUID")
            Me.mdictAfterActions.Add(objAfterActionMatch, thisAfterActionInfo)
          Else
            ' Turning COMPLEX off: the existing End If with the same IFGUID is searched for from
            ' the If's line onward. It is snapshotted into the before dictionary only, so Execute
            ' removes it without reinserting it and Undo restores it. If none is found, nothing
            ' extra is recorded.
            For intActionCtr As Integer = intActionIndex To mobjTask.ActionCount Step 1
              objAction = mobjTask.Action(intActionCtr)
              If (objAction.ActionType = genmAction.actEnd_Of_If AndAlso objAction.ExtProp.Value("IFGUID").ToString = thisActionInfo.strPairedActionGUID) Then
                thisAfterActionInfo.intIndex = intActionCtr
                thisAfterActionInfo.strActionGUID = objAction.GUID
                thisAfterActionInfo.strPairedActionGUID = objAction.ExtProp.Value("IFGUID").ToString
                thisAfterActionInfo.strTaskGUID = mobjTask.TaskGUID
                objAfterActionMatch.Copy(mobjTask.Action(intActionCtr), True, True, False)
                Me.mdictBeforeActionInfo.Add(thisAfterActionInfo, objAfterActionMatch)
                Exit For
              End If
              objAction = Nothing
            Next
          End If
        End If


      ElseIf objAction.ActionType = genmAction.actMousePress Then
        ' Mouse press and loop actions record their pairing GUID in the key but otherwise swap
        ' only themselves.
        thisActionInfo.strPairedActionGUID = objAction.ExtProp.Value("MOUSEBUTTONGUID")
        Me.mdictBeforeActionInfo.Add(thisActionInfo, objAction)
        Me.mdictAfterActions.Add(objActionAfterChanges, thisActionInfo)

      ElseIf (objAction.ActionType = genmAction.actLoop OrElse objAction.ActionType = genmAction.actBreak_Loop_Certain) Then
        thisActionInfo.strPairedActionGUID = objAction.ExtProp.Value("LOOPGUID")
        Me.mdictBeforeActionInfo.Add(thisActionInfo, objAction)
        Me.mdictAfterActions.Add(objActionAfterChanges, thisActionInfo)
      Else
        Me.mdictBeforeActionInfo.Add(thisActionInfo, objAction)
        Me.mdictAfterActions.Add(objActionAfterChanges, thisActionInfo)
      End If

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub

    Friend Sub Execute() Implements ICommand.Execute
      Dim thisKvp As KeyValuePair(Of CCommand.structActionInfo, CAction)

      On Error GoTo ERROR_HANDLER
      Me.mlstActionIndexesToBeSelected = New List(Of Integer)()
      ' All before actions are removed first, so the after indexes refer to the task without them.
      ' Each pointer shift runs before its deletion, at the line the action holds once the earlier
      ' before actions, which sit on lower lines, are gone.
      Dim intDeletedCount As Integer = 0
      For Each thisKvp In Me.mdictBeforeActionInfo
        Me.mobjProject.LiveStack.AdjustActionPtrsAfterDelete(mobjTask, New List(Of Integer)({thisKvp.Key.intIndex - intDeletedCount}), False)
        mobjTask.DeleteSpecificAction(thisKvp.Value.GUID)
        intDeletedCount += 1
      Next
      ' After actions go in at their stored lines, each shifting LiveStack pointers by one from
      ' that line to the end. TestStack is not adjusted here, unlike in the add command.
      For Each thisAfterKvp As KeyValuePair(Of CAction, CCommand.structActionInfo) In Me.mdictAfterActions
        Me.mobjTask.AddAction(thisAfterKvp.Key, thisAfterKvp.Value.intIndex, False)
        Me.mobjProject.LiveStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, thisAfterKvp.Value.intIndex, mobjTask.ActionCount - 1, 1)
        Me.mlstActionIndexesToBeSelected.Add(thisAfterKvp.Value.intIndex)
      Next

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub

    Friend Sub Undo() Implements CCommand.ICommand.Undo
      Dim thisKvp As KeyValuePair(Of CAction, CCommand.structActionInfo)

      On Error GoTo ERROR_HANDLER
      Me.mlstActionIndexesToBeSelected = New List(Of Integer)()
      ' Undo mirrors Execute: the after actions leave by GUID, then the saved before copies go
      ' back at their original lines. As in Execute, each pointer shift allows for the after
      ' actions already deleted from lower lines.
      Dim intDeletedCount As Integer = 0
      For Each thisKvp In Me.mdictAfterActions
        Me.mobjProject.LiveStack.AdjustActionPtrsAfterDelete(mobjTask, New List(Of Integer)({thisKvp.Value.intIndex - intDeletedCount}), False)
        mobjTask.DeleteSpecificAction(thisKvp.Key.GUID)
        intDeletedCount += 1
      Next
      ' The snapshot objects themselves are reinserted, so the next Execute finds and deletes them
      ' by the same GUIDs.
      For Each thisBeforeKvp As KeyValuePair(Of CCommand.structActionInfo, CAction) In Me.mdictBeforeActionInfo
        Me.mobjTask.AddAction(thisBeforeKvp.Value, thisBeforeKvp.Key.intIndex, False)
        Me.mobjProject.LiveStack.AdjustActionPtrsAfterInsert(mobjTask.TaskName, thisBeforeKvp.Key.intIndex, mobjTask.ActionCount - 1, 1)
        Me.mlstActionIndexesToBeSelected.Add(thisBeforeKvp.Key.intIndex)
      Next

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Sub

  End Class

  ''' <summary>
  ''' Changes the email connection letter on chosen actions and puts each previous letter back on
  ''' Undo.
  ''' </summary>
  Friend Class CEmail_QuickEditConnection
    Implements IActionCommand


    Private mobjProject As CProject
    Private mobjTask As CTask
    ''' <summary>
    ''' The caller's list itself is stored, so any change the caller makes to it before Execute
    ''' alters which lines are visited.
    ''' </summary>
    Private mlstActionIndexes As List(Of Integer)
    Private mstrNewEmailConnectionID As String = String.Empty
    ''' <summary>
    ''' Maps a line index to the letter it held before Execute. Only lines that Execute actually
    ''' changed are kept.
    ''' </summary>
    Private mdicOriginalEmailConnectionID As Dictionary(Of Integer, String)
    Private mlstActionIndexesToBeSelected As List(Of Integer)


    Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType

      On Error GoTo ERROR_HANDLER

      Return genmUndoItemType.itmEmailConnectionQuickEdit

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Function

    ''' <summary>
    ''' strNewLetter is the letter that Execute writes. Nothing is read from the task until Execute
    ''' runs.
    ''' </summary>
    Friend Sub New(objProject As CProject, strNewLetter As String, lstActionIndexes As List(Of Integer), objTask As CTask)

      On Error GoTo ERROR_HANDLER

      Me.mobjProject = objProject
      Me.mobjTask = objTask
      Me.mlstActionIndexes = lstActionIndexes
      Me.mstrNewEmailConnectionID = strNewLetter
      mlstActionIndexesToBeSelected = New List(Of Integer)()
      Me.mdicOriginalEmailConnectionID = New Dictionary(Of Integer, String)

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Sub

    Friend Function GetSelection() As List(Of Integer)

      On Error GoTo ERROR_HANDLER

      Return mlstActionIndexesToBeSelected

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Function

    Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
      Return GetSelection()
    End Function

    Friend Function GetTask() As CTask
      On Error GoTo ERROR_HANDLER

      Return mobjTask

      On Error Resume Next
      Exit Function

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Function


    Private Function GetTask1() As CTask Implements IActionCommand.GetTask
      Return GetTask()
    End Function
    Friend Sub Execute() Implements CCommand.ICommand.Execute
      Dim strOriginalLetter As String = String.Empty
      Dim objAction As CAction = Nothing

      On Error GoTo ERROR_HANDLER
      mlstActionIndexesToBeSelected = New List(Of Integer)()
      ' Rebuilt on every run so a redo records the letters present at that moment.
      mdicOriginalEmailConnectionID = New Dictionary(Of Integer, String)

      For Each lngActionIndex As Integer In mlstActionIndexes
        objAction = mobjTask.Action(lngActionIndex)
        If objAction.TargetTechnology = genmTechnology.actEmail Then
          strOriginalLetter = objAction.ExtProp.Value("EMAIL_LETTER")
          ' A duplicate line in the list is seen with the new letter the second time, so it is
          ' never added to the map twice.
          If strOriginalLetter <> mstrNewEmailConnectionID Then
            mdicOriginalEmailConnectionID.Add(lngActionIndex, objAction.ExtProp.Value("EMAIL_LETTER"))
            objAction.ExtProp.SetValue("EMAIL_LETTER", mstrNewEmailConnectionID, True)
            mlstActionIndexesToBeSelected.Add(lngActionIndex)
          End If
        End If
      Next

      On Error Resume Next
      objAction = Nothing
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next
    End Sub

    ''' <summary>
    ''' The selection list is left as Execute built it, so the same lines stay selected after Undo.
    ''' </summary>
    Friend Sub Undo() Implements CCommand.ICommand.Undo

      On Error GoTo ERROR_HANDLER

      ' Letters are restored by line number, so those lines must still hold the same actions as at
      ' Execute.
      For Each objKVP As KeyValuePair(Of Integer, String) In mdicOriginalEmailConnectionID
        mobjTask.Action(objKVP.Key).ExtProp.SetValue("EMAIL_LETTER", objKVP.Value, True)
      Next

      On Error Resume Next
      Exit Sub

ERROR_HANDLER:
      Dim lngError As Integer
      Dim strError As String

      lngError = Err.Number
      strError = Err.Description
      MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
      Resume Next

    End Sub



  End Class

End Class
