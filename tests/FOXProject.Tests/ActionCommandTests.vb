Imports FOXEnum
Imports FOXProject

''' <summary>
''' Tests for the action commands. Each command runs through the project's command manager with
''' RunNewCommand. Each is then checked after Undo, and sometimes after Execute, which reapplies the
''' most recently undone command.
''' </summary>
Public Class ActionCommandTests

    ''' <summary>
    ''' Builds a project with one normal task named Main. Callers then act on CurrentTask and expect
    ''' Main to be the startup task, so every test starts from a single empty task.
    ''' </summary>
    Friend Shared Function NewProject() As CProject
        Dim objProject As New CProject
        objProject.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        Return objProject
    End Function

    ''' <summary>
    ''' Creates an action that belongs to no task, a comment unless another type is given. Its NAME
    ''' property is the label that Names reads back. A command or AddAction must place it before any
    ''' task sees it.
    ''' </summary>
    Friend Shared Function NewAction(ByVal strName As String, Optional ByVal venmType As genmAction = genmAction.ceActionComment) As CAction
        Dim objAction As New CAction With {.ActionType = venmType}
        objAction.ExtProp.SetValue("NAME", strName)
        Return objAction
    End Function

    ''' <summary>
    ''' Joins each action's NAME in task order with commas, so "a,c,b" means three actions in
    ''' exactly that order. This lets one string assert both content and order.
    ''' </summary>
    Friend Shared Function Names(ByVal objTask As CTask) As String
        Return String.Join(",", objTask.Actions.Select(Function(objAction) CStr(objAction.ExtProp.Value("NAME"))))
    End Function

    Private Shared Sub Paste(ByVal objProject As CProject, ByVal intAfterLine As Integer, ParamArray aryNames() As String)
        Dim lstActions As List(Of CAction) = aryNames.Select(Function(strName) NewAction(strName)).ToList
        objProject.Command.RunNewCommand(New CCommand.CAddActionsCommand(objProject, objProject.CurrentTask, lstActions, intAfterLine, False))
    End Sub

    <Fact>
    Public Sub AddActionsUndoAndRedo()
        Dim objProject As CProject = NewProject()
        Dim objTask As CTask = objProject.CurrentTask
        Dim lstSelected As List(Of Integer) = Nothing
        ' The handler keeps only the list from the latest raise, so lstSelected shows the
        ' selection left by the most recent command.
        AddHandler objProject.ActionsInTaskModified, Sub(strGUID, lst) lstSelected = lst
        Paste(objProject, 0, "a", "b")
        Paste(objProject, 1, "c")
        Assert.Equal("a,c,b", Names(objTask))
        Assert.Equal({2}, lstSelected)
        ' Places the run pointer on the startup task. The next paste can then show how inserted
        ' lines move it.
        objProject.LiveStack.ResetToTopOfStartupTask()
        Paste(objProject, 0, "d")
        Assert.Equal(2, objProject.LiveStack.GetTopStackItem.ActionPointer)

        ' Undoing the d paste removes it and brings the pointer back from 2 to 1.
        objProject.Command.Undo()
        Assert.Equal("a,c,b", Names(objTask))
        Assert.Equal(1, objProject.LiveStack.GetTopStackItem.ActionPointer)
        ' The second undo removes c. The redo stack then holds d below c, so Execute reapplies the
        ' c paste and gives a,c,b again, without d.
        objProject.Command.Undo()
        Assert.Equal("a,b", Names(objTask))
        objProject.Command.Execute()
        Assert.Equal("a,c,b", Names(objTask))
    End Sub

    <Fact>
    Public Sub PastedIfGetsNewPairGUIDs()
        Dim objProject As CProject = NewProject()
        Dim objIf As CAction = NewAction("if", genmAction.actIf)
        objIf.ExtProp.SetValue("IFGUID", "G1")
        Dim objEndIf As CAction = NewAction("endif", genmAction.actEnd_Of_If)
        objEndIf.ExtProp.SetValue("IFGUID", "G1")
        objProject.Command.RunNewCommand(New CCommand.CAddActionsCommand(objProject, objProject.CurrentTask, New List(Of CAction) From {objIf, objEndIf}, 0, False))
        Dim objTask As CTask = objProject.CurrentTask
        ' Task lines are 1-based: objTask(1) is the pasted If and objTask(2) its End If.
        Assert.NotEqual("G1", objTask(1).ExtProp.Value("IFGUID"))
        Assert.Equal(objTask(1).ExtProp.Value("IFGUID"), objTask(2).ExtProp.Value("IFGUID"))
    End Sub

    <Fact>
    Public Sub EditMakingAnIfComplexAddsItsEndIf()
        Dim objProject As CProject = NewProject()
        Dim objIf As CAction = NewAction("if", genmAction.actIf)
        objIf.ExtProp.SetValue("IFGUID", "G1")
        objIf.ExtProp.SetValue("COMPLEX", False)
        objProject.CurrentTask.AddAction(NewAction("x"), 1, False)
        objProject.CurrentTask.AddAction(objIf, 2, False)
        ' The command gets an edited copy, and the If in the task is not touched by the test
        ' itself.
        Dim objEdited As New CAction
        objEdited.Copy(objIf, True, True, False)
        objEdited.ExtProp.SetValue("COMPLEX", True)
        objProject.Command.RunNewCommand(New CCommand.CEditActionCommand(objProject, objProject.CurrentTask, objEdited))
        Dim objTask As CTask = objProject.CurrentTask
        ' Two lines became three: x, the If and the new End If.
        Assert.Equal(3, objTask.ActionCount)
        Assert.Equal(genmAction.actEnd_Of_If, objTask(3).ActionType)
        Assert.Equal("G1", objTask(3).ExtProp.Value("IFGUID"))
        Assert.True(CBool(objTask(2).ExtProp.Value("COMPLEX")))
        objProject.Command.Undo()
        Assert.Equal(2, objTask.ActionCount)
        Assert.False(CBool(objTask(2).ExtProp.Value("COMPLEX")))
    End Sub

    <Fact>
    Public Sub EditingAnIfKeepsTheRunPointerOnItsAction()
        Dim objProject As CProject = NewProject()
        Dim objTask As CTask = objProject.CurrentTask
        Dim objIf As CAction = NewAction("if", genmAction.actIf)
        objIf.ExtProp.SetValue("IFGUID", "G1")
        Dim objNext As CAction = NewAction("y")
        objTask.AddAction(NewAction("x"), 1, False)
        objTask.AddAction(objIf, 2, False)
        objTask.AddAction(objNext, 3, False)
        objProject.LiveStack.ResetToTopOfStartupTask()
        objProject.LiveStack.GetTopStackItem.ActionPointer = 3
        ' Looks up y's current line by GUID instead of a fixed number, so the check holds wherever
        ' the End If lands.
        Dim fnPointerOnNext As Action = Sub() Assert.Equal(objTask.GetLineNoFromActionGUID(objNext.GUID), objProject.LiveStack.GetTopStackItem.ActionPointer)
        ' The True round adds an End If and the False round removes it. Each round runs edit, undo
        ' and redo.
        For Each blnComplex As Boolean In {True, False}
            Dim objEdited As New CAction
            objEdited.Copy(objTask(2), True, True, False)
            objEdited.ExtProp.SetValue("COMPLEX", blnComplex)
            objProject.Command.RunNewCommand(New CCommand.CEditActionCommand(objProject, objTask, objEdited))
            fnPointerOnNext()
            objProject.Command.Undo()
            fnPointerOnNext()
            ' Redo leaves this round's edit applied, so the False round starts from the If the
            ' True round made complex.
            objProject.Command.Execute()
        Next
        ' Once the False edit is redone, no End If remains and the task is back to x, if, y.
        Assert.Equal("x,if,y", Names(objTask))
        fnPointerOnNext()
    End Sub

    <Fact>
    Public Sub MoveActionsDownAndBack()
        Dim objProject As CProject = NewProject()
        Paste(objProject, 0, "a", "b", "c", "d", "e")
        Dim objTask As CTask = objProject.CurrentTask
        objProject.LiveStack.ResetToTopOfStartupTask()
        ' Pointer 4 is on d.
        objProject.LiveStack.GetTopStackItem.ActionPointer = 4
        objProject.Command.RunNewCommand(New CCommand.CMoveCommand(objProject, objTask, 1, 2, 3))
        Assert.Equal("c,d,a,b,e", Names(objTask))
        Assert.Equal(2, objProject.LiveStack.GetTopStackItem.ActionPointer)
        objProject.Command.Undo()
        Assert.Equal("a,b,c,d,e", Names(objTask))
        ' Undo restores the order and the pointer together.
        Assert.Equal(4, objProject.LiveStack.GetTopStackItem.ActionPointer)
    End Sub

    <Fact>
    Public Sub DeleteActionsAndUndoPutsThemBack()
        Dim objProject As CProject = NewProject()
        Paste(objProject, 0, "a", "b", "c", "d")
        Dim objTask As CTask = objProject.CurrentTask
        Dim lstSelected As List(Of Integer) = Nothing
        AddHandler objProject.ActionsInTaskModified, Sub(strGUID, lst) lstSelected = lst
        objProject.Command.RunNewCommand(New CCommand.CDeleteCommand(objProject, objTask, New List(Of Integer) From {3, 1}))
        Assert.Equal("b,d", Names(objTask))
        Assert.Equal({2}, lstSelected)
        objProject.Command.Undo()
        Assert.Equal("a,b,c,d", Names(objTask))
    End Sub

    <Fact>
    Public Sub DeletingAnEndIfMakesItsIfSimple()
        Dim objProject As CProject = NewProject()
        Dim objTask As CTask = objProject.CurrentTask
        Dim objIf As CAction = NewAction("if", genmAction.actIf)
        objIf.ExtProp.SetValue("IFGUID", "G1")
        objIf.ExtProp.SetValue("COMPLEX", True)
        Dim objEndIf As CAction = NewAction("endif", genmAction.actEnd_Of_If)
        objEndIf.ExtProp.SetValue("IFGUID", "G1")
        objTask.AddAction(objIf, 1, False)
        objTask.AddAction(objEndIf, 2, False)
        objProject.Command.RunNewCommand(New CCommand.CDeleteCommand(objProject, objTask, New List(Of Integer) From {2}))
        Assert.False(CBool(objTask(1).ExtProp.Value("COMPLEX")))
        objProject.Command.Undo()
        Assert.True(CBool(objTask(1).ExtProp.Value("COMPLEX")))
    End Sub

    <Fact>
    Public Sub UndoHistoryIsCapped()
        Dim objProject As CProject = NewProject()
        Dim blnRedo As Boolean = True
        ' EnableRedoButton reports whether a redo is possible. Starting at True proves that new
        ' commands switch it off.
        AddHandler objProject.EnableRedoButton, Sub(bln) blnRedo = bln
        ' 55 pastes of one action each give 55 undoable commands.
        For intIndex As Integer = 1 To 55
            Paste(objProject, 0, "a" & intIndex)
        Next
        ' Only 51 of the 55 are kept, so the 4 oldest pastes can no longer be undone.
        Assert.Equal(51, objProject.Command.UndoStack.Count)
        Assert.False(blnRedo)
        ' 60 undos outnumber the 51 stored, so the last 9 run with nothing left to undo, and the
        ' test expects no error from them.
        For intIndex As Integer = 1 To 60
            objProject.Command.Undo()
        Next
        ' 55 − 51 = 4 pasted actions remain. All 51 undone commands now sit in ExecuteStack, which
        ' enables redo.
        Assert.Equal(4, objProject.CurrentTask.ActionCount)
        Assert.Equal(51, objProject.Command.ExecuteStack.Count)
        Assert.True(blnRedo)
    End Sub

    <Fact>
    Public Sub ToggleCommandsUndo()
        Dim objProject As CProject = NewProject()
        Paste(objProject, 0, "a", "b")
        Dim objTask As CTask = objProject.CurrentTask
        With objProject.Command
            ' Sets a breakpoint on b, disables a and colors a blue, each as a separate undo step.
            .RunNewCommand(New CCommand.CBreakpointCommand(objTask, New List(Of Integer) From {2}, True))
            .RunNewCommand(New CCommand.CDisableCommand(objTask, New List(Of Integer) From {1}, True))
            .RunNewCommand(New CCommand.CColorCommand(objTask, New List(Of Integer) From {1}, genmActionColors.genmActionColors_Blue))
            Assert.True(objTask(2).Breakpoint AndAlso objTask(1).Disabled)
            Assert.Equal(genmActionColors.genmActionColors_Blue, objTask(1).Color)
            ' Clears breakpoints across the whole project, as a fourth undo step.
            .RunNewCommand(New CCommand.CClearAllBreakpointsCommand(objProject))
            Assert.False(objTask(2).Breakpoint)
            ' Three undos revert the clear, the color and the disable. The breakpoint command
            ' stays applied, so b has its breakpoint again and a is enabled.
            .Undo() : .Undo() : .Undo()
            Assert.True(objTask(2).Breakpoint)
            Assert.False(objTask(1).Disabled)
        End With
    End Sub

End Class
