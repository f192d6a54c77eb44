Imports System.IO
Imports FOXEnum
Imports FOXProject
Imports FOXSession

Public Class SessionTests
    <Fact>
    Public Sub ProjectOpensSavesAndRunsThroughTheSession()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "foxsession-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Dim strPath As String = Path.Combine(strFolder, "Flip" & FOXConstants.modConstants_ProductInfo.gstrPROJECT_FILE_EXT_NEW)
        ' The project is built and saved without a session, then opened through one, so the test
        ' covers the file round trip as well as the run.
        Dim objSource As New CProject
        objSource.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objSource.Variables.AddVariableByName("Flag", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
        Dim objAction As New CAction With {.ActionType = genmAction.TOGGLEVARIABLE}
        objAction.ExtProp.SetValue("TOGGLEVARIABLE_VARIABLE", "Flag")
        ' Position 1 makes the toggle the first action of CurrentTask, which here is Main, the
        ' only task.
        objSource.CurrentTask.AddAction(objAction, 1, False)
        objSource.FullPath = strPath
        Assert.True(objSource.SaveProject())

        Using objSession As New CSession
            Dim strOpened As String = Nothing
            Dim blnSaved As Boolean
            ' The open event passes the project name, which is the file name without its
            ' extension, so "Flip" is expected.
            AddHandler objSession.AfterOpenProject, Sub(strName) strOpened = strName
            AddHandler objSession.AfterSaveProject, Sub() blnSaved = True
            ' IntPtr.Zero passes no owner window.
            Assert.True(objSession.Project.OpenProject(IntPtr.Zero, strPath))
            Assert.Equal("Flip", strOpened)
            objSession.Run.RunScriptProject()
            Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
            Assert.Equal("True", objSession.Project.Variables.VariableByName("Flag").Value(False).ToString)
            ' Saving after the run checks that AfterSaveProject fires.
            Assert.True(objSession.Project.SaveProject())
            Assert.True(blnSaved)
        End Using
    End Sub

    <Fact>
    Public Sub ActionErrorRunsTheErrorTask()
        Using objSession As New CSession With {.SessionSettings = New FOXCore.CSessionSettings}
            With objSession.Project
                .AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
                ' OnError differs from Main only in its seventh argument being True. The test
                ' depends on that flag making it the task that runs on an action error.
                .AddTask("OnError", genmTaskType.taskNormal, "", "", "", False, True, False, False, False)
                ' Text is a text variable, so toggling it in Main fails. That failure sends the
                ' run to OnError, whose toggles set Noted and then Handled.
                .Variables.AddVariableByName("Text", genmVariableDataType.gintVTypeText, genmLanguage.English, "a", "", False)
                .Variables.AddVariableByName("Noted", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
                .Variables.AddVariableByName("Handled", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
                For Each strName As String In {"Text", "Noted", "Handled"}
                    Dim objAction As New CAction With {.ActionType = genmAction.TOGGLEVARIABLE}
                    objAction.ExtProp.SetValue("TOGGLEVARIABLE_VARIABLE", strName)
                    ' Text's toggle goes to Main and the other two go to OnError, each appended
                    ' after the task's existing actions.
                    Dim objTask As CTask = .Task(If(strName = "Text", "Main", "OnError"), Nothing)
                    objTask.AddAction(objAction, objTask.ActionCount + 1, False)
                Next
            End With
            objSession.Run.RunScriptProject()
            ' Handled is the last action of OnError, so "True" shows the error task ran to its
            ' end.
            Assert.Equal("True", objSession.Project.Variables.VariableByName("Handled").Value(False).ToString)
            ' The run's stack type is TaskListStack once the error task has run.
            Assert.Equal(genmStackType.TaskListStack, objSession.Run.StackType)
        End Using
    End Sub

    <Fact>
    Public Sub CallTaskRunsTheCalledTaskFirst()
        Using objSession As New CSession With {.SessionSettings = New FOXCore.CSessionSettings}
            With objSession.Project
                .AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
                .AddTask("Sub", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
                .Variables.AddVariableByName("Flag", genmVariableDataType.BOOLEAN, genmLanguage.English, "False", "", False)
                Dim objCall As New CAction With {.ActionType = genmAction.actCallTask}
                objCall.ExtProp.SetValue("SEQGUID", .Task("Sub", Nothing).TaskGUID)
                Dim objToggle As New CAction With {.ActionType = genmAction.TOGGLEVARIABLE}
                objToggle.ExtProp.SetValue("TOGGLEVARIABLE_VARIABLE", "Flag")
                .Task("Main", Nothing).AddAction(objCall, 1, False)
                .Task("Sub", Nothing).AddAction(objToggle, 1, False)
            End With
            objSession.Run.RunScriptProject()
            ' Main holds only the call and Flag is toggled only in Sub, so Flag being "True"
            ' proves the call ran Sub.
            Assert.Equal("True", objSession.Project.Variables.VariableByName("Flag").Value(False).ToString)
        End Using
    End Sub
End Class
