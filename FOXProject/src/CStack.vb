Option Strict Off
Option Explicit On

Imports FOXEnum

''' <summary>
''' One level of a run: the task and the line that runs next.
''' </summary>
Public Class CStackItem
    Public Property TaskName As String = ""
    Public Property ActionPointer As Integer = 1
End Class

''' <summary>
''' Where a run stands: a stack of task levels, the top one running. Edits to a task shift the
''' lines of the levels in that task so they keep pointing at the same actions.
''' </summary>
Public Class CStack

    Private mlstItems As New List(Of CStackItem)

    Public Property StackType As genmStackType = genmStackType.genmStackTypeNormal
    Public Property LoopTrackers As CLoopTrackers
    Public Property Project As CProject

    ''' <summary>
    ''' The running level, or Nothing when the stack is empty.
    ''' </summary>
    Public Function GetTopStackItem() As CStackItem
        If mlstItems.Count = 0 Then Return Nothing
        Return mlstItems(mlstItems.Count - 1)
    End Function

    Public Sub ClearStack()
        mlstItems.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mlstItems.Count
        End Get
    End Property

    ''' <summary>
    ''' The levels from the bottom one (where the run started) up to the running one.
    ''' </summary>
    Public ReadOnly Property Items As IReadOnlyList(Of CStackItem)
        Get
            Return mlstItems.AsReadOnly
        End Get
    End Property

    Public Sub RemoveTopStackItem()
        If mlstItems.Count > 0 Then mlstItems.RemoveAt(mlstItems.Count - 1)
    End Sub

    ''' <summary>
    ''' Puts a new level on top: task strTaskName, running next at line intLine.
    ''' </summary>
    Public Sub AddTopStackItem(ByVal strTaskName As String, ByVal intLine As Integer)
        mlstItems.Add(New CStackItem With {.TaskName = strTaskName, .ActionPointer = intLine})
    End Sub

    Public Sub ResetToTopOfStartupTask()
        ResetToStartupTask(1)
    End Sub

    Public Sub ResetToBottomOfStartupTask(ByVal blnSetDirty As Boolean)
        If Project Is Nothing OrElse Project.StartupTask Is Nothing Then Exit Sub
        ResetToStartupTask(Project.StartupTask.ActionCount + 1)
    End Sub

    Private Sub ResetToStartupTask(ByVal intLine As Integer)
        mlstItems.Clear()
        If Project Is Nothing OrElse Project.StartupTask Is Nothing Then Exit Sub
        mlstItems.Add(New CStackItem With {.TaskName = Project.StartupTask.TaskName, .ActionPointer = intLine})
    End Sub

    ''' <summary>
    ''' Points the running level at the project's current task, keeping its line while that line
    ''' is still in the task.
    ''' </summary>
    Public Sub SetNextAction()
        If Project Is Nothing OrElse Project.CurrentTask Is Nothing Then Exit Sub
        Dim objItem As CStackItem = GetTopStackItem()
        If objItem Is Nothing Then
            objItem = New CStackItem
            mlstItems.Add(objItem)
        End If
        objItem.TaskName = Project.CurrentTask.TaskName
        If objItem.ActionPointer < 1 OrElse objItem.ActionPointer > Project.CurrentTask.ActionCount + 1 Then objItem.ActionPointer = 1
    End Sub

    ''' <summary>
    ''' intCount actions were put in at intLine: levels at or after that line move down.
    ''' </summary>
    Public Sub AdjustActionPtrsAfterInsert(ByVal strTaskName As String, ByVal intLine As Integer, ByVal intLastLine As Integer, ByVal intCount As Integer)
        For Each objItem As CStackItem In ItemsInTask(strTaskName)
            If objItem.ActionPointer >= intLine Then objItem.ActionPointer += intCount
        Next
    End Sub

    ''' <summary>
    ''' The actions at lstLines (lines before the delete) are being taken out: each level moves up
    ''' by the number of them above its line.
    ''' </summary>
    Public Sub AdjustActionPtrsAfterDelete(ByVal objTask As CTask, ByVal lstLines As List(Of Integer), ByVal blnSetDirty As Boolean)
        If objTask Is Nothing OrElse lstLines Is Nothing Then Exit Sub
        For Each objItem As CStackItem In ItemsInTask(objTask.TaskName)
            Dim intPointer As Integer = objItem.ActionPointer
            objItem.ActionPointer -= lstLines.FindAll(Function(intLine) intLine < intPointer).Count
        Next
    End Sub

    ''' <summary>
    ''' Lines intStart to intEnd (intCount actions) moved down by intDistance lines.
    ''' </summary>
    Public Sub AdjustActionPtrsAfterMoveDown(ByVal strTaskName As String, ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intCount As Integer, ByVal intDistance As Integer)
        For Each objItem As CStackItem In ItemsInTask(strTaskName)
            If objItem.ActionPointer >= intStart AndAlso objItem.ActionPointer <= intEnd Then
                objItem.ActionPointer += intDistance
            ElseIf objItem.ActionPointer > intEnd AndAlso objItem.ActionPointer <= intEnd + intDistance Then
                objItem.ActionPointer -= intCount
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lines intStart to intEnd (intCount actions) moved up by intDistance lines.
    ''' </summary>
    Public Sub AdjustActionPtrsAfterMoveUp(ByVal strTaskName As String, ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intCount As Integer, ByVal intDistance As Integer)
        For Each objItem As CStackItem In ItemsInTask(strTaskName)
            If objItem.ActionPointer >= intStart AndAlso objItem.ActionPointer <= intEnd Then
                objItem.ActionPointer -= intDistance
            ElseIf objItem.ActionPointer >= intStart - intDistance AndAlso objItem.ActionPointer < intStart Then
                objItem.ActionPointer += intCount
            End If
        Next
    End Sub

    Private Function ItemsInTask(ByVal strTaskName As String) As List(Of CStackItem)
        Return mlstItems.FindAll(Function(objItem) String.Equals(objItem.TaskName, strTaskName, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
