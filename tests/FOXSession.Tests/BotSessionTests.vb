Imports System.IO
Imports DraroRa
Imports FOXEnum
Imports FOXProject
Imports FOXSession

Public Class BotSessionTests

    ''' <summary>
    ''' A bot session (as Foxtrot started by the hub makes it) whose project toggles Flag in Main and sets Done in its after task.
    ''' </summary>
    Private Shared Function BotSession() As CSession
        Dim objSession As CSession = NewSession(blnBotMode:=True)
        With objSession.Project
            .AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
            .AddTask("Wrap", genmTaskType.taskNormal, "", "", "", False, False, False, True, False)
            .Variables.AddVariableByName("Flag", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
            .Variables.AddVariableByName("Done", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
        End With
        AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "Flag")
        AddAction(objSession, "Main", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "Flag")
        AddAction(objSession, "Wrap", genmAction.TOGGLEVARIABLE, "TOGGLEVARIABLE_VARIABLE", "Done")
        Return objSession
    End Function

    <Fact>
    Public Sub RecordIsProcessedAndReplied()
        ' The fresh bot session from BotSession, disposed when the test ends.
        Using objSession As CSession = BotSession()
            ' RecordNumber and JobID are arbitrary; the test only checks that this same object
            ' comes back in the reply.
            Dim objRecord As New CRecord With {.RecordNumber = 3, .JobID = "7"}
            ' The reply from ProcessBotRecord has four elements: element 1 is the record passed
            ' in, element 2 the run state and element 3 its detail.
            Dim aryReply As Object() = objSession.ProcessBotRecord(objRecord)
            Assert.Equal(4, aryReply.Length)
            Assert.Same(objRecord, aryReply(1))
            Assert.Equal(genmBotRunState.CloseToMgrSuccess, aryReply(2))
            Assert.Equal(genmBotRunState_Detail.BotViewOffload, aryReply(3))
            ' Main toggles Flag twice, so a full run leaves it at its initial False; True here
            ' would mean only one toggle ran.
            Assert.Equal("False", Value(objSession, "Flag"))
        End Using
    End Sub

    <Fact>
    Public Sub SoloJobRunsAndClosesTheProject()
        Using objSession As CSession = BotSession()
            Dim blnClosed As Boolean
            ' Captures the success flag that AfterCloseProject passes, so the test can check that
            ' the project was closed and closed successfully.
            AddHandler objSession.AfterCloseProject, Sub(blnSuccess) blnClosed = blnSuccess
            ' The reply from RunSoloJob is one element shorter than the one from ProcessBotRecord:
            ' the state is at index 1 and the detail at index 2.
            Dim aryReply As Object() = objSession.RunSoloJob(0)
            Assert.Equal(3, aryReply.Length)
            Assert.Equal(genmBotRunState.Idle_RunTab, aryReply(1))
            Assert.Equal(genmBotRunState_Detail.IdleNormal_RunTab, aryReply(2))
            Assert.True(blnClosed)
        End Using
    End Sub

    <Fact>
    Public Sub AfterTaskRunsAlone()
        Using objSession As CSession = BotSession()
            Dim aryReply As Object() = objSession.RunAfterTask(0)
            Assert.Equal(4, aryReply.Length)
            Assert.Equal(genmBotRunState.SoloJobFinished_Successfully, aryReply(2))
            ' Done is set, so Wrap ran.
            Assert.Equal("True", Value(objSession, "Done"))
            ' Flag is still False, so Main's toggles did not run.
            Assert.Equal("False", Value(objSession, "Flag"))
        End Using
    End Sub

    <Fact>
    Public Sub PausedRecordResumesAndErroredBotRecovers()
        Using objSession As CSession = BotSession()
            Dim blnPaused As Boolean
            ' ProcessSingleAction is raised for each action, so this handler runs before or after
            ' every step of the run.
            AddHandler objSession.Run.ProcessSingleAction, Sub()
                                                              ' Only the first action pauses the bot; the guard
                                                              ' keeps every later action from pausing it again.
                                                              If Not blnPaused Then blnPaused = True : objSession.PauseRunningBot(0)
                                                          End Sub
            Dim aryReply As Object() = objSession.ProcessBotRecord(New CRecord With {.RecordNumber = 1})
            Assert.True(blnPaused)
            ' The pause ends ProcessBotRecord early, so it reports an active error state with
            ' BotPaused as the detail, not a success.
            Assert.Equal(genmBotRunState.CloseToMgrErrorActive, aryReply(2))
            Assert.Equal(genmBotRunState_Detail.BotPaused, aryReply(3))
            ' Only the first of Main's two toggles ran before the pause, so Flag is True.
            Assert.Equal("True", Value(objSession, "Flag"))

            ' Resuming runs the rest of Main, so the second toggle sets Flag back to False.
            aryReply = objSession.ResumeRunningBot(0)
            ' The state is read at Length - 2 because this test does not assert the length of the
            ' resume reply.
            Assert.Equal(genmBotRunState.SoloJobFinished_Successfully, aryReply(aryReply.Length - 2))
            Assert.Equal("False", Value(objSession, "Flag"))

            ' The reply from RecoverErroredBot has three elements, with the state at index 1, as
            ' in the RunSoloJob reply.
            aryReply = objSession.RecoverErroredBot(genmBotRunState_Detail.BotError, 0)
            Assert.Equal(3, aryReply.Length)
            Assert.Equal(genmBotRunState.PullQueueSuccess, aryReply(1))
        End Using
    End Sub
End Class
