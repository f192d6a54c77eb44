' Six nested command classes inside CCommand change which connection a group of task actions
' points at, and record enough to reverse the change. Each class is built with a task, a list of
' action positions and a new value; it targets one TargetTechnology and one extended-property key.
' Execute walks the positions, skips actions of other technologies and those already holding the
' new value, saves the old value per position, writes the new one and collects the changed
' positions. Undo writes the saved values back, so it must run after Execute on the same
' positions. GetSelection exposes the changed positions and ItemType tags the command kind for the
' undo list.
Imports FOXCollection
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXWin32

Partial Public Class CCommand
    Implements IDisposable
    ''' <summary>
    ''' Changes the HLLAPI_LETTER extended property of emulator actions to one new value, and
    ''' restores the earlier values on Undo.
    ''' </summary>
    Friend Class CEmulator_QuickEditConnection
        Implements IActionCommand
        Dim mobjProject As CProject
        Private mobjTask As CTask
        ''' <summary>
        ''' Positions into mobjTask to visit, held by reference to the caller's list, so changes the
        ''' caller makes to that list before Execute alter which actions are visited.
        ''' </summary>
        Private mlstActionIndexes As List(Of Integer)
        ''' <summary>
        ''' Value written into HLLAPI_LETTER by Execute; an action already holding this exact value
        ''' is treated as unchanged.
        ''' </summary>
        Dim mstrNewEmulatorConnectionID As String = String.Empty
        ''' <summary>
        ''' Maps a step position to the letter it had before Execute. It is filled only by Execute
        ''' and read by Undo, and Execute clears it before filling it, so it holds only the latest
        ''' call's entries.
        ''' </summary>
        Dim mdicOriginalEmulatorConnectionID As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Positions that Execute actually changed, in the order they appear in mlstActionIndexes.
        ''' The list is empty when nothing changed, and Execute clears it before filling it.
        ''' </summary>
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        ''' <summary>
        ''' Returns the fixed undo-item kind for this command; the private ICommand_ItemType below
        ''' forwards to it so the interface and Friend callers get the same value.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_Emulator_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Stores the inputs and creates empty working collections; nothing is changed in the task
        ''' until Execute runs, so a command can be built and discarded with no effect.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewEmulatorConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalEmulatorConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

' Any error in the assignments above is logged with the method's identity through MyPrintErr, and
' Resume Next continues with the statement after the one that failed.
L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        ''' <summary>
        ''' Returns the command's own list object, not a copy, so it reflects the most recent
        ''' Execute and a caller that edits it also edits the command's record.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' Example: positions {3, 5, 7}, new value "B"; action 3 is an emulator action holding "A",
        ''' action 5 has another technology, action 7 is an emulator action already holding "B". The
        ''' loop records {3: "A"}, sets action 3 to "B", leaves 5 and 7 alone, and the selection
        ''' becomes [3].
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingEmulatorConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            ' Clearing first lets Execute run again after Undo (a redo): the originals are read
            ' afresh from the restored values instead of piling onto the earlier record.
            mdicOriginalEmulatorConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                ' Actions targeting any other technology are skipped entirely, so they are neither
                ' changed, recorded nor selected.
                If objAction.TargetTechnology = genmTechnology.genm_Emulator Then
                    strExistingEmulatorConnectionID = objAction.ExtProp.Value("HLLAPI_LETTER")
                    ' Skipping equal values keeps the record and the selection limited to actions
                    ' whose value really changes, so Undo rewrites nothing that Execute did not
                    ' touch.
                    If strExistingEmulatorConnectionID <> mstrNewEmulatorConnectionID Then
                        ' The old value is saved before SetValue overwrites it; reversing these
                        ' two lines would store the new value and make Undo a no-op.
                        mdicOriginalEmulatorConnectionID.Add(ActionIndex, objAction.ExtProp.Value("HLLAPI_LETTER"))
                        objAction.ExtProp.SetValue("HLLAPI_LETTER", mstrNewEmulatorConnectionID, True)
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

' An error at any step is logged and execution resumes at the following statement, so within the
' loop the later positions are still processed.
L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
        ''' <summary>
        ''' Restores each recorded position to its saved value. Because it looks actions up by
        ''' position, the task must still hold the same actions at those positions as when Execute
        ''' ran; if the record is empty, nothing happens.
        ''' </summary>
        Friend Sub Undo()
            On Error GoTo L0

            ' The record is not cleared here, so a later Execute rebuilds it from the values as
            ' they stand after this restore.
            For Each objKeyValue As KeyValuePair(Of Integer, String) In mdicOriginalEmulatorConnectionID
                mobjTask(objKeyValue.Key).ExtProp.SetValue("HLLAPI_LETTER", objKeyValue.Value, True)
            Next
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Undo() Implements ICommand.Undo
            Undo()
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern for Excel actions: the EXCELLETTER property of actions whose TargetTechnology
    ''' is genm_Excel is set to one new value and can be restored.
    ''' </summary>
    Friend Class CExcel_QuickEditConnection
        Implements IActionCommand
        Dim mobjProject As CProject
        Private mobjTask As CTask
        Private mlstActionIndexes As List(Of Integer)
        Dim mstrNewExcelConnectionID As String = String.Empty
        ''' <summary>
        ''' Position to EXCELLETTER value before the latest Execute; Undo reads it and Execute
        ''' empties it before refilling.
        ''' </summary>
        Dim mdicOriginalExcelConnectionID As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Positions changed by the latest Execute, in the order they appear in mlstActionIndexes;
        ''' empty when nothing changed.
        ''' </summary>
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        ''' <summary>
        ''' Fixed undo-item kind for an Excel connection change, also returned through
        ''' ICommand.ItemType.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_Excel_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Keeps references to the project, task and position list and prepares the empty record
        ''' and selection that Execute fills.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewExcelConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalExcelConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        ''' <summary>
        ''' Hands back the live selection list that Execute clears and refills, not a snapshot.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' Walks the positions in list order; for each Excel action whose EXCELLETTER differs from
        ''' the new value, it saves the old value, writes the new one and adds the position to the
        ''' selection.
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingExcelConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            ' Both collections are reset so they describe only this run, which keeps Undo from
            ' restoring values from an earlier run.
            mdicOriginalExcelConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                If objAction.TargetTechnology = genmTechnology.genm_Excel Then
                    strExistingExcelConnectionID = objAction.ExtProp.Value("EXCELLETTER")
                    ' An action whose EXCELLETTER already equals the new value stays out of the
                    ' record, so the selection shows only real changes.
                    If strExistingExcelConnectionID <> mstrNewExcelConnectionID Then
                        ' Saving precedes the write below; otherwise the record would hold the new
                        ' value and Undo would restore nothing.
                        mdicOriginalExcelConnectionID.Add(ActionIndex, objAction.ExtProp.Value("EXCELLETTER"))
                        objAction.ExtProp.SetValue("EXCELLETTER", mstrNewExcelConnectionID, True)
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
        ''' <summary>
        ''' Writes every saved EXCELLETTER value back to the action at its recorded position; with
        ''' an empty record, for example after an Execute that changed nothing, it does nothing.
        ''' </summary>
        Friend Sub Undo()
            On Error GoTo L0

            For Each objKeyValue As KeyValuePair(Of Integer, String) In mdicOriginalExcelConnectionID
                mobjTask(objKeyValue.Key).ExtProp.SetValue("EXCELLETTER", objKeyValue.Value, True)
            Next
0:          On Error Resume Next
            Exit Sub

' A failure on one position is logged and Resume Next moves on, so the remaining positions are
' still restored.
L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Undo() Implements ICommand.Undo
            Undo()
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern for FTP actions, keyed on FTP_LETTER and on TargetTechnology genm_FTP.
    ''' </summary>
    Friend Class CFtp_QuickEditConnection
        Implements IActionCommand
        Dim mobjProject As CProject
        Private mobjTask As CTask
        Private mlstActionIndexes As List(Of Integer)
        Dim mstrNewFtpConnectionID As String = String.Empty
        ''' <summary>
        ''' Position to FTP_LETTER value as it was before the latest Execute; this is the only data
        ''' Undo uses.
        ''' </summary>
        Dim mdicOriginalFtpConnectionID As Dictionary(Of Integer, String)
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_FTP_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Only stores the arguments and creates empty collections; the task is left unchanged
        ''' until Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewFtpConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalFtpConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        ''' <summary>
        ''' Returns the positions the latest Execute changed; before any Execute the list is empty
        ''' but not Nothing.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' Example: positions {0, 2}, new value "C"; if action 0 is FTP with "A" and action 2 is
        ''' FTP with "C", only position 0 is recorded as "A", set to "C" and selected.
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingFtpConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            mdicOriginalFtpConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            ' Positions are visited in the caller's order, which fixes the order of the selection
            ' list.
            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                ' Filters by technology so that a mixed selection of actions changes only the FTP
                ' ones.
                If objAction.TargetTechnology = genmTechnology.genm_FTP Then
                    strExistingFtpConnectionID = objAction.ExtProp.Value("FTP_LETTER")
                    ' Equal values are left alone so Undo and the selection cover only actual
                    ' edits.
                    If strExistingFtpConnectionID <> mstrNewFtpConnectionID Then
                        mdicOriginalFtpConnectionID.Add(ActionIndex, objAction.ExtProp.Value("FTP_LETTER"))
                        objAction.ExtProp.SetValue("FTP_LETTER", mstrNewFtpConnectionID, True)
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
        ''' <summary>
        ''' Restores FTP_LETTER at each recorded position; positions refer to the task as it stands
        ''' now, so it relies on the action order being unchanged since Execute.
        ''' </summary>
        Friend Sub Undo()
            On Error GoTo L0

            ' Enumerates the record made by Execute and does not empty it, so Execute and Undo can
            ' alternate.
            For Each objKeyValue As KeyValuePair(Of Integer, String) In mdicOriginalFtpConnectionID
                mobjTask(objKeyValue.Key).ExtProp.SetValue("FTP_LETTER", objKeyValue.Value, True)
            Next
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Undo() Implements ICommand.Undo
            Undo()
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern for NWC actions, keyed on NWC_LETTER and on TargetTechnology genm_NWC.
    ''' </summary>
    Friend Class CNWC_QuickEditConnection
        Implements IActionCommand
        Dim mobjProject As CProject
        Private mobjTask As CTask
        Private mlstActionIndexes As List(Of Integer)
        Dim mstrNewNWCConnectionID As String = String.Empty
        ''' <summary>
        ''' Position to NWC_LETTER value before the latest Execute, cleared and refilled on each
        ''' Execute.
        ''' </summary>
        Dim mdicOriginalNWCConnectionID As Dictionary(Of Integer, String)
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        ''' <summary>
        ''' Fixed undo-item kind for an NWC connection change; ICommand_ItemType returns the same
        ''' value.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_NWC_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Records the inputs only; the position list is shared with the caller rather than copied.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewNWCConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalNWCConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        ''' <summary>
        ''' Returns the task the positions refer to, so callers can resolve the selected positions
        ''' against it.
        ''' </summary>
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' For each NWC action whose NWC_LETTER differs from the new value, saves the old value,
        ''' writes the new one and selects the position; all other positions are passed over.
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingNWCConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            mdicOriginalNWCConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                ' Non-NWC actions in the list are ignored, so they are never recorded or selected.
                If objAction.TargetTechnology = genmTechnology.genm_NWC Then
                    strExistingNWCConnectionID = objAction.ExtProp.Value("NWC_LETTER")
                    ' A position already holding the new value produces no record entry, keeping
                    ' Undo from touching it.
                    If strExistingNWCConnectionID <> mstrNewNWCConnectionID Then
                        mdicOriginalNWCConnectionID.Add(ActionIndex, objAction.ExtProp.Value("NWC_LETTER"))
                        objAction.ExtProp.SetValue("NWC_LETTER", mstrNewNWCConnectionID, True)
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
        ''' <summary>
        ''' Puts back the saved NWC_LETTER values by position; it changes only positions that the
        ''' latest Execute changed.
        ''' </summary>
        Friend Sub Undo()
            On Error GoTo L0

            ' Looks each action up again by its position, so the task's action order must match
            ' what it was at Execute time.
            For Each objKeyValue As KeyValuePair(Of Integer, String) In mdicOriginalNWCConnectionID
                mobjTask(objKeyValue.Key).ExtProp.SetValue("NWC_LETTER", objKeyValue.Value, True)
            Next
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Undo() Implements ICommand.Undo
            Undo()
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern for PDF actions, keyed on PDF_LETTER and on TargetTechnology genm_PDF.
    ''' </summary>
    Friend Class CPdf_QuickEditConnection
        Implements IActionCommand
        Dim mobjProject As CProject
        Private mobjTask As CTask
        Private mlstActionIndexes As List(Of Integer)
        Dim mstrNewPdfConnectionID As String = String.Empty
        ''' <summary>
        ''' Position to PDF_LETTER value before the latest Execute; Undo replays these entries.
        ''' </summary>
        Dim mdicOriginalPdfConnectionID As Dictionary(Of Integer, String)
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_PDF_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Stores the arguments and creates the empty record and selection; no action is read or
        ''' changed here.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewPdfConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalPdfConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        ''' <summary>
        ''' Gives callers the task whose positions the selection refers to.
        ''' </summary>
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' Example: positions {4}, new value "D"; a PDF action at 4 holding "A" ends with record
        ''' {4: "A"}, PDF_LETTER "D" and selection [4]; if it already held "D", both stay empty.
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingPdfConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            mdicOriginalPdfConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                ' Only PDF actions are edited; any other technology is skipped without a record.
                If objAction.TargetTechnology = genmTechnology.genm_PDF Then
                    strExistingPdfConnectionID = objAction.ExtProp.Value("PDF_LETTER")
                    ' The comparison decides both the edit and the selection, so unchanged
                    ' positions never show as changed.
                    If strExistingPdfConnectionID <> mstrNewPdfConnectionID Then
                        mdicOriginalPdfConnectionID.Add(ActionIndex, objAction.ExtProp.Value("PDF_LETTER"))
                        ' Written only after the old value is in the record, which is what lets
                        ' Undo restore it.
                        objAction.ExtProp.SetValue("PDF_LETTER", mstrNewPdfConnectionID, True)
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
        ''' <summary>
        ''' Writes each saved PDF_LETTER back to its position; it relies on Execute having filled
        ''' the record first.
        ''' </summary>
        Friend Sub Undo()
            On Error GoTo L0

            ' The record is enumerated as Execute left it and kept afterwards, so a later Execute
            ' refreshes it.
            For Each objKeyValue As KeyValuePair(Of Integer, String) In mdicOriginalPdfConnectionID
                mobjTask(objKeyValue.Key).ExtProp.SetValue("PDF_LETTER", objKeyValue.Value, True)
            Next
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        Private Sub ICommand_Undo() Implements ICommand.Undo
            Undo()
        End Sub
    End Class
    Partial Friend Class CSlack_QuickEditConnection
        Implements IActionCommand
        ''' <summary>
        ''' Same pattern for Slack actions, keyed on SLACK_LETTER and on TargetTechnology
        ''' genm_Slack.
        ''' </summary>
        Dim mobjProject As CProject
        Private mobjTask As CTask
        Private mlstActionIndexes As List(Of Integer)
        Dim mstrNewSlackConnectionID As String = String.Empty
        ''' <summary>
        ''' Position to SLACK_LETTER value before the latest Execute, emptied at the start of each
        ''' Execute.
        ''' </summary>
        Dim mdicOriginalSlackConnectionID As Dictionary(Of Integer, String)
        Dim mlstActionIndexesToBeSelected As List(Of Integer)
        ''' <summary>
        ''' Fixed undo-item kind for a Slack connection change, returned through ICommand.ItemType
        ''' as well.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType
            On Error GoTo L1

            ItemType = genmUndoItemType.genmUndoItem_Actions_Change_Slack_Connection
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function ICommand_ItemType() As genmUndoItemType Implements ICommand.ItemType
            Return ItemType()
        End Function
        ''' <summary>
        ''' Saves the inputs and creates empty collections; the task stays unchanged until Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                           ByVal strNewLetter As String,
                           ByVal lstActionIndexes As List(Of Integer),
                           ByVal objTask As CTask)
            On Error GoTo L0

            mobjProject = objProject
            mobjTask = objTask
            mlstActionIndexes = lstActionIndexes
            mstrNewSlackConnectionID = strNewLetter
            mlstActionIndexesToBeSelected = New List(Of Integer)
            mdicOriginalSlackConnectionID = New Dictionary(Of Integer, String)
0:          On Error Resume Next
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        ''' <summary>
        ''' Returns the same list object Execute fills, so its contents follow the latest Execute.
        ''' </summary>
        Friend Function GetSelection() As List(Of Integer)
            On Error GoTo L1

            GetSelection = mlstActionIndexesToBeSelected
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function GetActionSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
            Return GetSelection()
        End Function
        Friend Function GetTask() As CTask
            On Error GoTo L1

            GetTask = mobjTask
0:          On Error Resume Next
            Exit Function

L1:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Function
        Private Function IActionCommand_GetTask() As CTask Implements IActionCommand.GetTask
            Return GetTask()
        End Function
        ''' <summary>
        ''' For each Slack action whose SLACK_LETTER differs from the new value, saves the old
        ''' value, writes the new one and selects the position.
        ''' </summary>
        Friend Sub Execute()
            Dim strExistingSlackConnectionID As String = String.Empty
            Dim objAction As CAction = Nothing
            On Error GoTo L0
            ' Resetting both collections makes them describe only this run, which a restore step
            ' that reads the record depends on.
            mdicOriginalSlackConnectionID.Clear()
            mlstActionIndexesToBeSelected.Clear()

            For Each ActionIndex As Integer In mlstActionIndexes
                objAction = mobjTask(ActionIndex)
                ' Actions of other technologies pass through untouched and unrecorded.
                If objAction.TargetTechnology = genmTechnology.genm_Slack Then
                    strExistingSlackConnectionID = objAction.ExtProp.Value("SLACK_LETTER")
                    ' Positions already set to the new value are skipped, so the record holds only
                    ' real changes.
                    If strExistingSlackConnectionID <> mstrNewSlackConnectionID Then
                        mdicOriginalSlackConnectionID.Add(ActionIndex, objAction.ExtProp.Value("SLACK_LETTER"))
                        objAction.ExtProp.SetValue("SLACK_LETTER", mstrNewSlackConnectionID, True)
                        ' The selection grows in the order of mlstActionIndexes, one entry per
                        ' changed position.
                        mlstActionIndexesToBeSelected.Add(ActionIndex)
                    End If
                End If
            Next
0:          On Error Resume Next
            objAction = Nothing
            Exit Sub

L0:         Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub
        ''' <summary>
        ''' Private interface member that forwards ICommand.Execute to the Friend Execute, so both
        ''' entry points run the same logic.
        ''' </summary>
        Private Sub ICommand_Execute() Implements ICommand.Execute
            Execute()
        End Sub
    End Class
End Class
