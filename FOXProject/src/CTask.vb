Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports FOXEnum

''' <summary>
''' A named list of actions. Action lines run from 1 to ActionCount.
''' </summary>
<Serializable>
Public Class CTask
    Implements ISerializable, IDeserializationCallback

    ''' <summary>
    ''' Starts as an empty string rather than Nothing; CTasks compares task names case-blind, and
    ''' AddTaskObj refuses a second task whose name is already in the list.
    ''' </summary>
    Private mstrTaskName As String = ""
    ''' <summary>
    ''' Filled by CWin32Helper.GenerateGUID in the parameterless constructor only; the deserializing
    ''' constructor reads it from the stream instead, and CopyFromTask overwrites it only when
    ''' blnCopyGUID is True.
    ''' </summary>
    Private mstrTaskGUID As String
    Private mstrTaskNotes As String = ""
    ''' <summary>
    ''' Stays 0 until set; CopyFromTask does not copy it, so a copied task keeps its own number.
    ''' </summary>
    Private mintTaskId As Integer
    ''' <summary>
    ''' CTasks.TaskCount(False) leaves out tasks whose type is taskSub, so changing this value
    ''' changes that count.
    ''' </summary>
    Private menmTaskType As genmTaskType = genmTaskType.taskNormal
    Private mblnIsErrorTask As Boolean
    Private mblnIsBeforeTask As Boolean
    Private mblnIsAfterTask As Boolean
    Private mblnLinkedToProject As Boolean
    Private mstrLinkedProject As String = ""
    Private mlstActions As New List(Of CAction)
    ''' <summary>
    ''' Holds the array read by the deserializing constructor until OnDeserialization moves it into
    ''' mlstActions; Nothing at every other time.
    ''' </summary>
    Private maryDeserializedActions() As CAction
    ''' <summary>
    ''' GetObjectData never writes this field, so a deserialized task starts with no current action;
    ''' CopyFromTask does not copy it either.
    ''' </summary>
    <NonSerialized> Private mobjCurrentAction As CAction

    Public Sub New()
        ' Each task built here gets a fresh GUID; tasks read from a file do not pass through this
        ' constructor.
        mstrTaskGUID = New FOXWin32.CWin32Helper().GenerateGUID(True, False)
    End Sub

    Public Property TaskName As String
        Get
            Return mstrTaskName
        End Get
        Set(ByVal value As String)
            mstrTaskName = value
        End Set
    End Property

    Public Property TaskGUID As String
        Get
            Return mstrTaskGUID
        End Get
        Set(ByVal value As String)
            mstrTaskGUID = value
        End Set
    End Property

    ''' <summary>
    ''' The task's number in its project, given when the project takes the task.
    ''' </summary>
    Public Property TaskId As Integer
        Get
            Return mintTaskId
        End Get
        Set(ByVal value As Integer)
            mintTaskId = value
        End Set
    End Property

    Public Property TaskNotes As String
        Get
            Return mstrTaskNotes
        End Get
        Set(ByVal value As String)
            mstrTaskNotes = value
        End Set
    End Property

    Public Property TaskType As genmTaskType
        Get
            Return menmTaskType
        End Get
        Set(ByVal value As genmTaskType)
            menmTaskType = value
        End Set
    End Property

    Public Property IsErrorTask As Boolean
        Get
            Return mblnIsErrorTask
        End Get
        Set(ByVal value As Boolean)
            mblnIsErrorTask = value
        End Set
    End Property

    Public Property IsBeforeTask As Boolean
        Get
            Return mblnIsBeforeTask
        End Get
        Set(ByVal value As Boolean)
            mblnIsBeforeTask = value
        End Set
    End Property

    Public Property IsAfterTask As Boolean
        Get
            Return mblnIsAfterTask
        End Get
        Set(ByVal value As Boolean)
            mblnIsAfterTask = value
        End Set
    End Property

    Public Property LinkedToProject As Boolean
        Get
            Return mblnLinkedToProject
        End Get
        Set(ByVal value As Boolean)
            mblnLinkedToProject = value
        End Set
    End Property

    Public Property LinkedProject As String
        Get
            Return mstrLinkedProject
        End Get
        Set(ByVal value As String)
            mstrLinkedProject = value
        End Set
    End Property

    ''' <summary>
    ''' The action of this task that is being run or edited.
    ''' </summary>
    Public Property CurrentAction As CAction
        Get
            Return mobjCurrentAction
        End Get
        Set(ByVal value As CAction)
            mobjCurrentAction = value
        End Set
    End Property

    Public ReadOnly Property ActionCount As Integer
        Get
            ' Also the highest line that Item, Action and DeleteSpecificAction accept.
            Return mlstActions.Count
        End Get
    End Property

    Public ReadOnly Property Actions As List(Of CAction)
        Get
            ' Returns the live list, not a copy, so callers that add, remove or reorder through it
            ' change the task's lines directly.
            Return mlstActions
        End Get
    End Property

    ''' <summary>
    ''' The action at a line (1 to ActionCount), or Nothing past either end.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal intLine As Integer) As CAction
        Get
            ' With 3 actions, Item(0) and Item(4) give Nothing, and Item(1) gives mlstActions(0).
            If intLine < 1 OrElse intLine > mlstActions.Count Then Return Nothing
            Return mlstActions(intLine - 1)
        End Get
    End Property

    Public ReadOnly Property Action(ByVal intLine As Integer) As CAction
        Get
            Return Item(intLine)
        End Get
    End Property

    Public Function ActionByGUID(ByVal strGUID As String) As CAction
        Return Item(GetLineNoFromActionGUID(strGUID))
    End Function

    ''' <summary>
    ''' The line of the action with this GUID, or 0.
    ''' </summary>
    Public Function GetLineNoFromActionGUID(ByVal strGUID As String) As Integer
        For intIndex As Integer = 0 To mlstActions.Count - 1
            ' Index + 1 turns the list index into a line number.
            If String.Equals(mlstActions(intIndex).GUID, strGUID, StringComparison.OrdinalIgnoreCase) Then Return intIndex + 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Puts the action at line intLine, moving that line and those below it down one; a line past
    ''' the end appends it.
    ''' </summary>
    Public Sub AddAction(ByVal objAction As CAction, ByVal intLine As Integer, ByVal blnSetDirty As Boolean)
        ' A Nothing action is ignored without raising an error.
        If objAction Is Nothing Then Exit Sub
        If intLine < 1 OrElse intLine > mlstActions.Count Then
            mlstActions.Add(objAction)
        Else
            mlstActions.Insert(intLine - 1, objAction)
        End If
    End Sub

    Public Sub DeleteSpecificAction(ByVal strGUID As String)
        DeleteSpecificAction(GetLineNoFromActionGUID(strGUID))
    End Sub

    Public Sub DeleteSpecificAction(ByVal intLine As Integer)
        ' An out-of-range line does nothing; otherwise each later action moves up one line.
        If intLine >= 1 AndAlso intLine <= mlstActions.Count Then mlstActions.RemoveAt(intLine - 1)
    End Sub

    ''' <summary>
    ''' The line an End If for the If with this IFGUID takes: the line after that If (0 if none).
    ''' </summary>
    Public Function GetIfActionsMatchingEndIfPosition(ByVal strIFGUID As String) As Integer
        ' Looks only at If actions, matching the GUID stored in their IFGUID extended property.
        Dim intLine As Integer = FindPairedLine(genmAction.actIf, "IFGUID", strIFGUID)
        If intLine = 0 Then Return 0
        Return intLine + 1
    End Function

    ''' <summary>
    ''' The line of the End Loop that closes the loop with this LOOPGUID (0 if none).
    ''' </summary>
    Public Function GetLoopActionsMatchingEndLoopPosition(ByVal strLoopGUID As String) As Integer
        ' Unlike the If case, the line returned is the End Loop's own line, with no offset.
        Return FindPairedLine(genmAction.actEnd_Loop, "LOOPGUID", strLoopGUID)
    End Function

    ''' <summary>
    ''' Returns the line of the first action that has the given type and whose extended property
    ''' strProperty equals strGUID case-blind, or 0 when no action matches.
    ''' </summary>
    Private Function FindPairedLine(ByVal venmActionType As genmAction, ByVal strProperty As String, ByVal strGUID As String) As Integer
        For intIndex As Integer = 0 To mlstActions.Count - 1
            With mlstActions(intIndex)
                ' Because AndAlso short-circuits, ExtProp is read only for actions of the
                ' requested type.
                If .ActionType = venmActionType AndAlso String.Equals(CStr(.ExtProp.Value(strProperty)), strGUID, StringComparison.OrdinalIgnoreCase) Then Return intIndex + 1
            End With
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Makes this task a copy of objSource, with copies of its actions.
    ''' </summary>
    Public Sub CopyFromTask(ByVal objSource As CTask, ByVal blnCopyGUID As Boolean, ByVal blnCopyActions As Boolean, ByVal blnCopyActionGUIDs As Boolean)
        ' A Nothing source leaves this task unchanged.
        If objSource Is Nothing Then Exit Sub
        With objSource
            mstrTaskName = .TaskName
            ' Without blnCopyGUID the task keeps its own GUID, so the copy and the source can sit
            ' side by side and still be found apart by TaskByGUID.
            If blnCopyGUID Then mstrTaskGUID = .TaskGUID
            mstrTaskNotes = .TaskNotes
            menmTaskType = .TaskType
            mblnIsErrorTask = .IsErrorTask
            mblnIsBeforeTask = .IsBeforeTask
            mblnIsAfterTask = .IsAfterTask
            mblnLinkedToProject = .LinkedToProject
            mstrLinkedProject = .LinkedProject
            ' When blnCopyActions is False, the task's existing actions stay as they are.
            If blnCopyActions Then
                mlstActions = New List(Of CAction)
                For Each objSourceAction As CAction In .Actions
                    Dim objAction As New CAction
                    ' Each line gets a new CAction filled by Copy, so later edits to the copy do
                    ' not reach the source's action objects.
                    objAction.Copy(objSourceAction, blnCopyActionGUIDs, True, False)
                    mlstActions.Add(objAction)
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' The key names written here must match the ones the deserializing constructor reads; renaming
    ''' one on a single side stops existing files from loading.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("TaskName", mstrTaskName)
        info.AddValue("TaskGUID", mstrTaskGUID)
        info.AddValue("TaskNotes", mstrTaskNotes)
        info.AddValue("TaskId", mintTaskId)
        ' The enum is stored as its Int32 value, and the reading side turns it back with GetInt32
        ' and CType.
        info.AddValue("TaskType", CInt(menmTaskType))
        info.AddValue("IsErrorTask", mblnIsErrorTask)
        info.AddValue("IsBeforeTask", mblnIsBeforeTask)
        info.AddValue("IsAfterTask", mblnIsAfterTask)
        info.AddValue("LinkedToProject", mblnLinkedToProject)
        info.AddValue("LinkedProject", mstrLinkedProject)
        ' The action list is stored as an array; the deserializing constructor asks for CAction()
        ' under the same key.
        info.AddValue("Actions", mlstActions.ToArray)
    End Sub

    ''' <summary>
    ''' Field initializers still run in this constructor, so mlstActions is an empty list here and
    ''' ActionCount stays 0 until OnDeserialization runs.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        mstrTaskName = info.GetString("TaskName")
        mstrTaskGUID = info.GetString("TaskGUID")
        mstrTaskNotes = info.GetString("TaskNotes")
        mintTaskId = info.GetInt32("TaskId")
        menmTaskType = CType(info.GetInt32("TaskType"), genmTaskType)
        mblnIsErrorTask = info.GetBoolean("IsErrorTask")
        mblnIsBeforeTask = info.GetBoolean("IsBeforeTask")
        mblnIsAfterTask = info.GetBoolean("IsAfterTask")
        mblnLinkedToProject = info.GetBoolean("LinkedToProject")
        mstrLinkedProject = info.GetString("LinkedProject")
        maryDeserializedActions = CType(info.GetValue("Actions", GetType(CAction())), CAction())
    End Sub

    ''' <summary>
    ''' The actions are taken over once the whole file is read, when the array holds them all.
    ''' </summary>
    Public Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
        ' Nothing means the task did not come from a stream or the array was already taken over,
        ' so a second call changes nothing.
        If maryDeserializedActions Is Nothing Then Exit Sub
        ' The new list holds the same CAction objects as the array, in the same line order.
        mlstActions = New List(Of CAction)(maryDeserializedActions)
        ' Clears the array so later calls do not replace the list again.
        maryDeserializedActions = Nothing
    End Sub

End Class

''' <summary>
''' The tasks of a task group, in the order added, found by name (case-blind) or GUID.
''' </summary>
Public Class CTasks
    Implements IEnumerable

    ''' <summary>
    ''' Position = index + 1; order is insertion order, as set by AddTaskObj.
    ''' </summary>
    Private mlstTasks As New List(Of CTask)
    Private mobjProject As CProject

    ''' <summary>
    ''' The project whose tasks these are (its current task is theirs).
    ''' </summary>
    Friend Property Project As CProject
        Get
            Return mobjProject
        End Get
        Set(ByVal value As CProject)
            mobjProject = value
        End Set
    End Property

    Public ReadOnly Property CurrentTask As CTask
        Get
            If mobjProject Is Nothing Then Return Nothing
            Dim objTask As CTask = mobjProject.CurrentTask
            ' Gives Nothing when the project's current task is not in this list, including after
            ' Clear or Remove has taken that task out.
            If objTask Is Nothing OrElse Not mlstTasks.Contains(objTask) Then Return Nothing
            Return objTask
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstTasks.Count
        End Get
    End Property

    Public Function TaskCount(ByVal blnIncludeSubTasks As Boolean) As Integer
        If blnIncludeSubTasks Then Return mlstTasks.Count
        ' With 5 tasks of which 2 are taskSub, TaskCount(False) gives 3 and TaskCount(True) gives
        ' 5.
        Return mlstTasks.FindAll(Function(objTask) objTask.TaskType <> genmTaskType.taskSub).Count
    End Function

    ''' <summary>
    ''' The task at a position (1 to Count), or Nothing.
    ''' </summary>
    Public Function Task(ByVal intIndex As Integer) As CTask
        If intIndex < 1 OrElse intIndex > mlstTasks.Count Then Return Nothing
        Return mlstTasks(intIndex - 1)
    End Function

    Public Function Task(ByVal strTaskName As String) As CTask
        ' Find returns the first task whose name matches case-blind, or Nothing; names can still
        ' repeat if TaskName is changed after the task is added.
        Return mlstTasks.Find(Function(objTask) String.Equals(objTask.TaskName, strTaskName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function TaskByGUID(ByVal strTaskGUID As String) As CTask
        ' GUIDs are not checked for repeats when a task is added, so the first match in list order
        ' wins.
        Return mlstTasks.Find(Function(objTask) String.Equals(objTask.TaskGUID, strTaskGUID, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Adds the task after the task named strAfterTaskName, or at the end. A task whose name is
    ''' already there is not added.
    ''' </summary>
    Public Function AddTaskObj(ByVal objTask As CTask, ByVal strAfterTaskName As String, ByVal blnSetDirty As Boolean) As Boolean
        ' Returns False without adding when objTask is Nothing or a task with the same name,
        ' compared case-blind, is already here.
        If objTask Is Nothing OrElse Task(objTask.TaskName) IsNot Nothing Then Return False
        ' An empty or unknown after-name falls back to appending at the end.
        Dim objAfter As CTask = If(String.IsNullOrEmpty(strAfterTaskName), Nothing, Task(strAfterTaskName))
        If objAfter Is Nothing Then
            mlstTasks.Add(objTask)
        Else
            ' With A, B, C and an after-name of "b", B is at index 1, so the new task goes in at
            ' index 2, giving A, B, new, C.
            mlstTasks.Insert(mlstTasks.IndexOf(objAfter) + 1, objTask)
        End If
        Return True
    End Function

    Public Sub Remove(ByVal strTaskName As String)
        Dim objTask As CTask = Task(strTaskName)
        ' An unknown name does nothing.
        If objTask IsNot Nothing Then mlstTasks.Remove(objTask)
    End Sub

    Public Sub Clear()
        mlstTasks.Clear()
    End Sub

    Public Sub ClearAllBreakpoints()
        ' Walks every action of every task through each task's live Actions list.
        For Each objTask As CTask In mlstTasks
            For Each objAction As CAction In objTask.Actions
                objAction.Breakpoint = False
            Next
        Next
    End Sub

    Public Sub ClearAllBookmarks()
        For Each objTask As CTask In mlstTasks
            For Each objAction As CAction In objTask.Actions
                objAction.Bookmarked = False
            Next
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Enumerates the live list, so adding or removing tasks inside a For Each over CTasks
        ' throws InvalidOperationException.
        Return mlstTasks.GetEnumerator()
    End Function

End Class

''' <summary>
''' Pairs a name with its own CTasks; nothing here sets that CTasks's Project, so its CurrentTask
''' gives Nothing until the Project is set.
''' </summary>
Public Class CTaskGroup

    Private mstrName As String
    Private mobjTasks As New CTasks

    Public Sub New(ByVal strName As String)
        mstrName = strName
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return mstrName
        End Get
    End Property

    Public ReadOnly Property Tasks As CTasks
        Get
            Return mobjTasks
        End Get
    End Property

End Class

''' <summary>
''' A project's task groups. A project keeps all its tasks in one group, its system task group,
''' which is also the current one.
''' </summary>
Public Class CTaskGroups
    Implements IEnumerable

    Private mlstTaskGroups As New List(Of CTaskGroup)
    Private mobjCurrentTaskGroup As CTaskGroup

    ''' <summary>
    ''' The group passed in becomes the first entry and also the current group; a Nothing group
    ''' still counts, so Count is 1 and TaskGroup(1) gives Nothing.
    ''' </summary>
    Public Sub New(ByVal objTaskGroup As CTaskGroup)
        mlstTaskGroups.Add(objTaskGroup)
        mobjCurrentTaskGroup = objTaskGroup
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mlstTaskGroups.Count
        End Get
    End Property

    ''' <summary>
    ''' The group at a position (1 to Count), or Nothing.
    ''' </summary>
    Public Function TaskGroup(ByVal intIndex As Integer) As CTaskGroup
        ' 1-based, like CTasks.Task; 0 or a value past Count gives Nothing.
        If intIndex < 1 OrElse intIndex > mlstTaskGroups.Count Then Return Nothing
        Return mlstTaskGroups(intIndex - 1)
    End Function

    Public ReadOnly Property CurrentTaskGroup As CTaskGroup
        Get
            Return mobjCurrentTaskGroup
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mlstTaskGroups.GetEnumerator()
    End Function

End Class
