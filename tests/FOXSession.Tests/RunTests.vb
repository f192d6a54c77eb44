Imports System.IO
Imports FOXEnum
Imports FOXProject
Imports FOXSession

Public Class RunTests
    ''' <summary>
    ''' Returns a session with tasks Main and Sub, a text variable Count set to "0", and boolean
    ''' variables A, B and C set to "False". The toggle actions flip these booleans, so each one's
    ''' final text shows whether its action ran an odd or even number of times.
    ''' </summary>
    Private Shared Function NewSession(Optional blnBare As Boolean = False) As CSession
        ' With blnBare, the session gets only a fresh CSessionSettings instead of the setup that
        ' modFoxtrotSession.NewSession performs.
        Dim objSession As CSession = If(blnBare, New CSession With {.SessionSettings = New FOXCore.CSessionSettings}, modFoxtrotSession.NewSession())
        With objSession.Project
            .AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
            .AddTask("Sub", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
            .Variables.AddVariableByName("Count", genmVariableDataType.gintVTypeText, genmLanguage.English, "0", "", False)
            For Each strName As String In {"A", "B", "C"}
                .Variables.AddVariableByName(strName, genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
            Next
        End With
        Return objSession
    End Function

    <Fact>
    Public Sub IfRunsItsLinesSkipsItsElseAndLoopMakesOnePass()
        Using objSession As CSession = NewSession()
            ' The shared IFGUID value I1 ties If, Else and End If together, just as LOOPGUID L1
            ' ties the loop to its end. The condition is the literal True, so only the If branch
            ' should run.
            AddAction(objSession, "Main", genmAction.actIf, "IFGUID", "I1", "COMPLEX", "True")
            AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "A")
            AddAction(objSession, "Main", genmAction.actElse, "IFGUID", "I1")
            AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "B")
            AddAction(objSession, "Main", genmAction.actEnd_Of_If, "IFGUID", "I1")
            AddAction(objSession, "Main", genmAction.actLoop, "LOOPGUID", "L1")
            AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "C")
            ' C is toggled inside the loop, so one pass leaves it "True" and a second pass would
            ' turn it back to "False". The expected True, False, True also shows that B's Else
            ' branch was skipped.
            AddAction(objSession, "Main", genmAction.actEnd_Loop, "LOOPGUID", "L1")
            objSession.Run.RunScriptProject()
            ' The run's error text is the assertion message, so a failed run reports why.
            Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
            Assert.Equal({"True", "False", "True"}, {Value(objSession, "A"), Value(objSession, "B"), Value(objSession, "C")})
        End Using
    End Sub

    <Fact>
    Public Sub AMembersErrorTextStopsTheRunAsTheActionError()
        ' Bare: the text asserted is the one a session without a Diag object gives; frmMain's session always holds one.
        Using objSession As CSession = NewSession(blnBare:=True)
            ' The run stops at this failing action, so the toggle after it never runs and A keeps
            ' its "False".
            AddAction(objSession, "Main", genmAction.DiagnosticLine)
            AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "A")
            objSession.Run.RunScriptProject()
            Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
            Assert.Equal("The Diagnostic object is not available.", objSession.Run.RunSettings.Error_Action.ErrorDesc)
            Assert.Equal("False", Value(objSession, "A"))
        End Using
    End Sub

    <Fact>
    Public Sub PauseInACalledTaskResumesThere()
        Using objSession As CSession = NewSession()
            AddAction(objSession, "Main", genmAction.actCallTask, "SEQGUID", objSession.Project.Task("Sub", Nothing).TaskGUID)
            AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "C")
            AddAction(objSession, "Sub", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "A")
            AddAction(objSession, "Sub", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "B")
            ' Action(2) is Sub's second action, the toggle of B. After the first run B is still
            ' "False", so the run pauses before a breakpointed action executes.
            objSession.Project.Task("Sub", Nothing).Action(2).Breakpoint = True
            objSession.Run.RunScriptProject()
            Assert.Equal(genmRunState.Paused, objSession.Run.RunState)
            ' Sub's item on top of the stack shows the pause is inside the called task.
            Assert.Equal("Sub", objSession.Run.Stack.GetTopStackItem.TaskName)
            Assert.Equal({"True", "False", "False"}, {Value(objSession, "A"), Value(objSession, "B"), Value(objSession, "C")})
            ' The second call resumes at the breakpoint: B toggles, Sub returns and Main toggles
            ' C. A stays "True", so Sub was not run again from its start.
            objSession.Run.RunScriptProject()
            Assert.Equal({"True", "True", "True"}, {Value(objSession, "A"), Value(objSession, "B"), Value(objSession, "C")})
            Assert.Null(objSession.Run.Stack.GetTopStackItem)
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineOpensRunsAndEndsTheSession()
        Dim strPath As String = Path.Combine(Path.GetTempPath(), "foxrun-" & Guid.NewGuid.ToString("N") & FOXConstants.modConstants_ProductInfo.gstrPROJECT_FILE_EXT_NEW)
        Using objSource As CSession = NewSession()
            AddAction(objSource, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "A")
            objSource.Project.FullPath = strPath
            ' One session saves the project and a second opens it from disk, so the command line
            ' works on a file.
            Assert.True(objSource.Project.SaveProject())
        End Using
        Using objSession As CSession = modFoxtrotSession.NewSession()
            Dim lstCommands As New List(Of String)
            Dim blnTerminated As Boolean
            ' Commands are recorded as the session reports them, with mode changes marked "Mode",
            ' so the assertion checks their order.
            AddHandler objSession.CommandEvent, Sub(strCommand) lstCommands.Add(strCommand)
            AddHandler objSession.OpenProjectLocationOnMainThread, Sub(strID, strLocation) objSession.Project.OpenProject(IntPtr.Zero, strLocation)
            AddHandler objSession.SessionTerminate, Sub(blnPrompt, blnSave) blnTerminated = True
            AddHandler objSession.ModeChanged, Sub(venmMode) lstCommands.Add("Mode")
            ' /PORT=5 raises no CommandEvent, as the expected list shows, and the mode change
            ' falls between /RunMode=1 and /Run.
            objSession.CommandLine.ProcessCommandLine("/PORT=5 /Open=""" & strPath & """ /RunMode=1 /Run /Exit")
            Assert.Equal({"/Open=""" & strPath & """", "/RunMode=1", "Mode", "/Run", "/Exit"}, lstCommands)
            ' A is "True" only if /Run ran the project that /Open loaded.
            Assert.Equal("True", Value(objSession, "A"))
            Assert.True(blnTerminated)
        End Using
    End Sub
End Class
