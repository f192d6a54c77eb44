Option Strict Off
Option Explicit On

Imports FOXEnum

''' <summary>
''' The loops a run is inside, one tracker per LOOPGUID (kept upper case).
''' </summary>
Public Class CLoopTrackers
    Implements IEnumerable

    ''' <summary>
    ''' The list keeps insertion order. Every lookup goes through FindTracker, which compares GUIDs
    ''' without regard to case.
    ''' </summary>
    Private mlstLoopTrackers As New List(Of CLoopTracker)
    ' Trackers that the last move of actions dropped, by GUID, so undoing the move puts them back.
    Private mdicResetByMove As New Dictionary(Of String, CLoopTracker)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Count As Integer
        Get
            Return mlstLoopTrackers.Count
        End Get
    End Property

    Public Function ItemExists(ByVal strLoopGUID As String) As Boolean
        Return FindTracker(strLoopGUID) IsNot Nothing
    End Function

    ''' <summary>
    ''' Starts tracking the loop that objLoopAction begins, unless it is already tracked.
    ''' </summary>
    Public Function AddLoopTracker(ByVal objLoopAction As CAction, ByVal blnReset As Boolean, ByVal intStackLevel As Integer, ByVal blnIsInfinite As Boolean) As CLoopTracker
        ' The GUID comes from the action's LOOPGUID extended property and is upper-cased. A
        ' tracker is therefore stored the same way whatever case the action holds.
        Dim strGUID As String = UCase(CStr(objLoopAction.ExtProp.Value("LOOPGUID")))
        Dim objTracker As CLoopTracker = FindTracker(strGUID)
        If objTracker Is Nothing Then
            objTracker = New CLoopTracker
            objTracker.GUID = strGUID
            mlstLoopTrackers.Add(objTracker)
        End If
        ' A tracker that already exists keeps its iteration count unless blnReset is set. Stack
        ' level and the infinite flag are overwritten on every call, whether or not the tracker is
        ' new.
        If blnReset Then objTracker.Iteration = 0
        objTracker.StackLevel = intStackLevel
        objTracker.IsInfinite = blnIsInfinite
        Return objTracker
    End Function

    Public Sub DeleteAllLoopTrackersForLoopGUID(ByVal strLoopGUID As String)
        ' This removes every tracker whose GUID matches without regard to case, not just the first
        ' one.
        mlstLoopTrackers.RemoveAll(Function(objTracker) String.Equals(objTracker.GUID, strLoopGUID, StringComparison.OrdinalIgnoreCase))
    End Sub

    ''' <summary>
    ''' After lines intStart to intEnd of a task moved by intDiff lines, drops the tracker of each
    ''' loop (dicLoops: loop line and End Loop line before the move) whose body the move changed.
    ''' Undoing the move (genmClipboardUndoMoveActions) puts back the trackers the move dropped.
    ''' </summary>
    Public Sub HandleResetLoop(ByVal lstSelected As List(Of Integer), ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intDiff As Integer, ByVal strTaskName As String,
                               ByVal dicLoops As Dictionary(Of Tuple(Of Tuple(Of String, Integer), Tuple(Of String, Integer)), CLoopTracker), ByVal venmType As genmClipboardActionType)
        ' With no loop map there is nothing to drop or restore.
        If dicLoops Is Nothing Then Exit Sub
        For Each objEntry In dicLoops
            Dim strGUID As String = UCase(objEntry.Value.GUID)
            ' On undo, a loop gets back only a tracker that this object itself dropped, and only
            ' when no tracker with that GUID has been added since. The saved entry is forgotten
            ' either way, so a second undo restores nothing.
            If venmType = genmClipboardActionType.genmClipboardUndoMoveActions Then
                If mdicResetByMove.ContainsKey(strGUID) Then
                    If Not ItemExists(strGUID) Then mlstLoopTrackers.Add(mdicResetByMove(strGUID))
                    mdicResetByMove.Remove(strGUID)
                End If
            ElseIf LoopBodyChanged(objEntry.Key.Item1.Item2, objEntry.Key.Item2.Item2, intStart, intEnd, intDiff) Then
                Dim objTracker As CLoopTracker = FindTracker(strGUID)
                If objTracker IsNot Nothing Then
                    ' Keyed by GUID, a second drop of the same loop replaces the tracker saved by
                    ' the first.
                    mdicResetByMove(strGUID) = objTracker
                    mlstLoopTrackers.Remove(objTracker)
                End If
            End If
        Next
    End Sub

    Private Shared Function LoopBodyChanged(ByVal intLoopLine As Integer, ByVal intEndLine As Integer, ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intDiff As Integer) As Boolean
        Dim blnLoopMoved As Boolean = intLoopLine >= intStart AndAlso intLoopLine <= intEnd
        Dim blnEndMoved As Boolean = intEndLine >= intStart AndAlso intEndLine <= intEnd
        ' When both the loop line and its End Loop line are inside the moved block, the whole loop
        ' travels together and its body is unchanged.
        If blnLoopMoved AndAlso blnEndMoved Then Return False
        ' When exactly one end moved, lines enter or leave the body.
        If blnLoopMoved <> blnEndMoved Then Return True
        ' With neither end moved, the body changed only if the block was strictly inside the loop
        ' before the move and not after, or the reverse. Example: loop 2 to End Loop 10, block
        ' 4..5 moved by +10. Before, 2<4 and 5<10, so it was inside. After, the loop line stays 2
        ' and End Loop 10 becomes 8, but 15<8 fails, so it is outside and the result is True.
        Dim blnInsideBefore As Boolean = intLoopLine < intStart AndAlso intEnd < intEndLine
        Dim intNewLoopLine As Integer = LineAfterMove(intLoopLine, intStart, intEnd, intDiff)
        Dim intNewEndLine As Integer = LineAfterMove(intEndLine, intStart, intEnd, intDiff)
        Dim blnInsideAfter As Boolean = intNewLoopLine < intStart + intDiff AndAlso intEnd + intDiff < intNewEndLine
        Return blnInsideBefore <> blnInsideAfter
    End Function

    Private Shared Function LineAfterMove(ByVal intLine As Integer, ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intDiff As Integer) As Integer
        Dim intCount As Integer = intEnd - intStart + 1
        If intLine >= intStart AndAlso intLine <= intEnd Then Return intLine + intDiff
        If intDiff > 0 AndAlso intLine > intEnd AndAlso intLine <= intEnd + intDiff Then Return intLine - intCount
        If intDiff < 0 AndAlso intLine >= intStart + intDiff AndAlso intLine < intStart Then Return intLine + intCount
        Return intLine
    End Function

    Private Function FindTracker(ByVal strLoopGUID As String) As CLoopTracker
        ' Returns the first tracker whose GUID matches without regard to case, or Nothing when
        ' none does.
        Return mlstLoopTrackers.Find(Function(objTracker) String.Equals(objTracker.GUID, strLoopGUID, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumeration follows list order. A tracker put back by undo goes to the end, not to its
        ' old place.
        Return mlstLoopTrackers.GetEnumerator()
    End Function

End Class
