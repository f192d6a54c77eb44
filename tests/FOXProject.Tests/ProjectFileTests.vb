Imports System.IO
Imports FOXEnum
Imports FOXProject

''' <summary>
''' Tests for saving and reopening project files, for importing from them and for linking them. Each
''' file sits in its own temporary folder.
''' </summary>
Public Class ProjectFileTests

    ''' <summary>
    ''' Creates a new folder under the temp path, named with a fresh GUID, so no two tests share or
    ''' overwrite a file. Returns a path in it with the project file extension.
    ''' </summary>
    Private Shared Function TempFile(ByVal strName As String) As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "foxproject-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return Path.Combine(strFolder, strName & FOXConstants.modConstants_ProductInfo.gstrPROJECT_FILE_EXT_NEW)
    End Function

    ''' <summary>
    ''' Builds the selection map that import and linking take: per view, the picked items and a
    ''' parallel list with one True flag per item. For example, ("Shared") gives ({"Shared"},
    ''' {True}).
    ''' </summary>
    Private Shared Function ImportInfo(ByVal venmView As genmViewCenterView, ParamArray aryItems() As String) As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
        Return New Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean))) From {
            {venmView, Tuple.Create(aryItems.Cast(Of Object).ToList, aryItems.Select(Function(strItem) True).ToList)}}
    End Function

    ''' <summary>
    ''' Saves a project with a Shared task holding one action, s1, at strPath, as the source for the
    ''' import and link tests. The assertion stops the test if the save fails.
    ''' </summary>
    Private Shared Function LibraryProject(ByVal strPath As String) As CProject
        Dim objProject As CProject = ActionCommandTests.NewProject()
        objProject.AddTask("Shared", genmTaskType.taskNormal, "lib", "", "", False, False, False, False, False)
        objProject.Task("Shared", Nothing).AddAction(ActionCommandTests.NewAction("s1"), 1, False)
        objProject.FullPath = strPath
        Assert.True(objProject.SaveProject())
        Return objProject
    End Function

    <Fact>
    Public Sub SavedProjectReopensTheSame()
        ' Stores one of each kind of project content, saves, opens the file into a new CProject,
        ' and compares each piece with what was saved.
        Dim strPath As String = TempFile("Orders")
        Dim objProject As CProject = ActionCommandTests.NewProject()
        With objProject
            .CurrentTask.AddAction(ActionCommandTests.NewAction("a"), 1, False)
            .CurrentTask(1).Breakpoint = True
            .AddTask("OnError", genmTaskType.taskNormal, "handles errors", "", "", False, True, False, False, False)
            .ProjectProperties.SetValue("PROJECTNOTES", "notes")
            .Variables.AddVariableByName("V1", genmVariableDataType.gintVTypeText, genmLanguage.English, "one", "", False)
            Dim objCredential As FOXCore.CCredential = .Credentials.CreateNewCredentialObject("Login")
            objCredential.Username = "ann"
            .Credentials.AddCredentialByObject(objCredential)
            ' Adds the eight connections through commands, the same set ProjectItemTests uses, so
            ' each is reloaded under letter A.
            For Each objCommand As CCommand.ICommand In ProjectItemTests.AddConnectionCommands(objProject)
                .Command.RunNewCommand(objCommand)
            Next
            .LookupLists.AddLookupListByObject(New FOXCore.CLookupList With {.Name = "Codes"})
            .LookupLists.AddRow("Codes", 1, "X1")
            .LinkedProjects.AddLinkedProjectByName("Lib", "lib.fox", Nothing)
            .Publish.CurrentBotflowID = 7
            .FullPath = strPath
            Assert.True(.SaveProject())
            ' A successful save leaves the project not dirty.
            Assert.False(.Dirty.Dirty)
        End With

        Dim objOpened As New CProject
        Dim strOpened As String = Nothing
        ' AfterOpenProject reports the project name without folder or extension, Orders for this
        ' file.
        AddHandler objOpened.AfterOpenProject, Sub(strName) strOpened = strName
        Assert.True(objOpened.OpenProject(IntPtr.Zero, strPath))
        With objOpened
            Assert.Equal("Orders", strOpened)
            Assert.Equal("Main", .CurrentTask.TaskName)
            Assert.Equal("a", .CurrentTask(1).ExtProp.Value("NAME"))
            Assert.True(.CurrentTask(1).Breakpoint)
            ' The action's GUID comes back equal, so GUIDs are stored in the file rather than
            ' created on open.
            Assert.Equal(objProject.CurrentTask(1).GUID, .CurrentTask(1).GUID)
            ' The OnError task reopens as the error task, with its notes.
            Assert.Equal("OnError", .ErrorTask.TaskName)
            Assert.Equal("handles errors", .ErrorTask.TaskNotes)
            Assert.Equal("notes", .ProjectProperties.Value("PROJECTNOTES"))
            Assert.Equal("one", .Variables.VariableByName("V1").Value)
            Assert.Equal("ann", .Credentials.CredentialByName("Login").Username)
            Assert.Equal({1, 1, 1, 1, 1, 1, 1, 1}, {.ExcelConnections.Count, .EmulatorConnections.Count, .FTPConnections.Count, .PdfConnections.Count,
                                                    .SlackConnections.Count, .NWCConnections.Count, .EmailAccounts.Count, .SQLConnections.Count})
            Assert.Equal("book.xlsx", .ExcelConnections.ExcelConnection("A").WorkbookName)
            Assert.Equal({"ftp.local", "one.pdf", "http://127.0.0.1/hook"}, {.FTPConnections.FtpConnection("A").Host, .PdfConnections.PdfConnection("A").PdfName, .SlackConnections.SlackConnection("A").WebhookURL})
            Assert.Equal("127.0.0.1", .EmailAccounts.EmailAccount("A").SMTPServer)
            Assert.Equal("db", .SQLConnections.SQLConnection("A").Database)
            Assert.Equal(1, .LookupLists.LookupList("Codes").RowCount)
            Assert.Equal("lib.fox", .LinkedProjects.LinkedProject("Lib").Path)
            Assert.Equal(7, .Publish.CurrentBotflowID)
        End With
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNoProjectFails()
        Dim strPath As String = TempFile("Broken")
        File.WriteAllText(strPath, "not a project")
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim blnFailed As Boolean
        AddHandler objProject.ReadProjectFailed, Sub() blnFailed = True
        Assert.False(objProject.OpenProject(IntPtr.Zero, strPath))
        Assert.True(blnFailed)
        Assert.True(objProject.TaskExists("Main"))
    End Sub

    <Fact>
    Public Sub ImportCopiesPickedItemsAndUndoRemovesThem()
        Dim objFrom As CProject = LibraryProject(TempFile("Lib"))
        objFrom.Variables.AddVariableByName("LV", genmVariableDataType.gintVTypeText, genmLanguage.English, "x", "", False)
        objFrom.Command.RunNewCommand(New CCommand.CNWCConnection_Add(objFrom, "A", "flows", "token", ""))
        Dim objTo As CProject = ActionCommandTests.NewProject()
        ' Each key is a view, and its entry lists the items picked in that view.
        Dim objInfo = ImportInfo(genmViewCenterView.genmvwTasksView, "Shared")
        objInfo.Add(genmViewCenterView.genmvwVariables, Tuple.Create(New List(Of Object) From {"LV"}, New List(Of Boolean) From {True}))
        objInfo.Add(genmViewCenterView.genmvwNWCConnections, Tuple.Create(New List(Of Object) From {"A"}, New List(Of Boolean) From {True}))
        ' The import runs on the target's command manager, so the target's Undo reverts it.
        objTo.Command.RunNewCommand(New CCommand.CProjectImport(objFrom, objInfo, objTo))
        Assert.Equal("s1", objTo.Task("Shared", Nothing)(1).ExtProp.Value("NAME"))
        Assert.True(objTo.Variables.VariableExists("LV"))
        Assert.Equal("flows", objTo.NWCConnections.NWCConnection("A").NWCName)
        objTo.Command.Undo()
        Assert.False(objTo.TaskExists("Shared"))
        Assert.False(objTo.Variables.VariableExists("LV"))
        Assert.False(objTo.NWCConnections.ItemExists("A"))
        ' The import did not remove the task from the source project.
        Assert.True(objFrom.TaskExists("Shared"))
    End Sub

    <Fact>
    Public Sub LinkedProjectOpensItsFileWhenFirstAsked()
        Dim strLibPath As String = TempFile("Lib")
        LibraryProject(strLibPath)
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim objLinked As New CLinkedProject With {.Name = "Lib", .Path = strLibPath, .ImportInfo = ImportInfo(genmViewCenterView.genmvwTasksView, "Shared")}
        objProject.Command.RunNewCommand(New CCommand.CLinkedProjects_Add(objProject, objLinked))
        With objProject.Task("Shared", Nothing)
            Assert.True(.LinkedToProject)
            ' The task records the link as the link's name plus .rpa, not as the file path.
            Assert.Equal("Lib.rpa", .LinkedProject)
        End With

        Dim objFromList As CLinkedProject = objProject.LinkedProjects.LinkedProject("Lib")
        ' With the file moved away, Project gives Nothing, so it is read on first request, not
        ' when the link was added. The later success shows that the failed attempt was not kept.
        File.Move(strLibPath, strLibPath & ".moved")
        Assert.Null(objFromList.Project)
        File.Move(strLibPath & ".moved", strLibPath)
        Assert.True(objFromList.Project.TaskExists("Shared"))

        ' One undo removes both the link and the task it brought in.
        objProject.Command.Undo()
        Assert.False(objProject.TaskExists("Shared"))
        Assert.False(objProject.LinkedProjects.LinkedProjectExists("Lib"))
    End Sub

    <Fact>
    Public Sub MovingAnActionIntoALoopResetsItsTrackerUntilUndone()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim objTask As CTask = objProject.CurrentTask
        Dim objLoop As CAction = ActionCommandTests.NewAction("loop", genmAction.actLoop)
        objLoop.ExtProp.SetValue("LOOPGUID", "L1")
        Dim objEnd As CAction = ActionCommandTests.NewAction("end", genmAction.actEnd_Loop)
        objEnd.ExtProp.SetValue("LOOPGUID", "L1")
        For Each objAction As CAction In {ActionCommandTests.NewAction("x"), objLoop, ActionCommandTests.NewAction("b"), objEnd, ActionCommandTests.NewAction("y")}
            ' Appends each action at the end in turn, giving x,loop,b,end,y.
            objTask.AddAction(objAction, objTask.ActionCount + 1, False)
        Next
        ' Iteration 2 gives the tracker a value that a freshly created tracker would not have, so
        ' the final check can tell it was restored.
        objProject.LoopTrackers.AddLoopTracker(objLoop, True, 1, False).Iteration = 2

        objProject.Command.RunNewCommand(New CCommand.CMoveCommand(objProject, objTask, 5, 5, 1))
        Assert.Equal("y,x,loop,b,end", ActionCommandTests.Names(objTask))
        Assert.True(objProject.LoopTrackers.ItemExists("L1"))

        objProject.Command.RunNewCommand(New CCommand.CMoveCommand(objProject, objTask, 2, 2, 4))
        Assert.Equal("y,loop,b,x,end", ActionCommandTests.Names(objTask))
        Assert.False(objProject.LoopTrackers.ItemExists("L1"))
        objProject.Command.Undo()
        Assert.Equal("y,x,loop,b,end", ActionCommandTests.Names(objTask))
        ' Single also proves that undo restored exactly one tracker, not a duplicate.
        Assert.Equal(2, objProject.LoopTrackers.Cast(Of CLoopTracker).Single.Iteration)
    End Sub

End Class
