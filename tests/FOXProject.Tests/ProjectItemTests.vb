Imports FOXEnum
Imports FOXProject

''' <summary>
''' Tests for the task, variable, credential, connection, lookup list and project property commands.
''' Each runs through the project's command manager and is checked again after Undo, and in places
''' after Execute.
''' </summary>
Public Class ProjectItemTests

    ''' <summary>
    ''' One add command for each connection kind, each adding its connection under letter A.
    ''' </summary>
    Friend Shared Function AddConnectionCommands(ByVal objProject As CProject) As List(Of CCommand.ICommand)
        ' This only builds the commands, and nothing changes until each is passed to
        ' RunNewCommand. The order here is the order that the lstExists and lstCount lists in the
        ' other tests follow.
        Return New List(Of CCommand.ICommand) From {
            New CCommand.CExcel_AddConnection(objProject, "A", "book.xlsx", ""),
            New CCommand.CEmulator_AddConnection(objProject, "A", genmEmulatorType.EMUL_AVIVA, genmHostType.Unknown, "S", ""),
            New CCommand.CFtpConnection_Add(objProject, New List(Of FOXTechFTP.CFtpConnection) From {New FOXTechFTP.CFtpConnection With {.Letter = "A", .Host = "ftp.local"}}),
            New CCommand.CPdfConnection_Add(objProject, New List(Of FOXTechPDF.CPdfConnection) From {New FOXTechPDF.CPdfConnection With {.Letter = "A", .PdfName = "one.pdf"}}),
            New CCommand.CSlackConnection_Add(objProject, "A", "team", "http://127.0.0.1/hook", ""),
            New CCommand.CNWCConnection_Add(objProject, "A", "flows", "token", ""),
            New CCommand.CEmailAccount_Add(objProject, "A", "", False, genmEmailAccountPurpose.SendOnly, "me", "127.0.0.1", "25", False, "", "", False, ""),
            New CCommand.CSQLConnection_Add(objProject, "A", "127.0.0.1", genmSQLServerType.MySQL, genmSQLAuthenticationType.Unknown, "", "3306", "db", "", "30")}
    End Function

    <Fact>
    Public Sub TasksAddEditDeleteWithUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim lstViews As New List(Of String)
        ' Each raise stores its selected names joined by commas, so the list grows by one string
        ' per raise.
        AddHandler objProject.ItemsViewModified, Sub(venmView, lst) lstViews.Add(String.Join(",", lst))
        With objProject.Command
            .RunNewCommand(New CCommand.CTasks_Add(objProject, "Second", genmTaskType.taskNormal, "notes"))
            Assert.True(objProject.TaskExists("Second"))
            .RunNewCommand(New CCommand.CTasks_Edit(objProject, "Second", "Renamed", "new notes"))
            Assert.Equal("new notes", objProject.Task("Renamed", Nothing).TaskNotes)
            ' Renaming a task that is not the startup task leaves Main as the startup task.
            Assert.Equal("Main", objProject.StartupTask.TaskName)
            .RunNewCommand(New CCommand.CTasks_Delete(objProject, objProject.Task("Renamed", Nothing)))
            Assert.False(objProject.TaskExists("Renamed"))
            .Undo()
            Assert.True(objProject.TaskExists("Renamed"))
            .Undo()
            Assert.Equal("notes", objProject.Task("Second", Nothing).TaskNotes)
            .Undo()
            Assert.False(objProject.TaskExists("Second"))
        End With
        ' Checks only the most recent ItemsViewModified raise, whose selection joined to Second.
        Assert.Equal("Second", lstViews.Last)
    End Sub

    <Fact>
    Public Sub RenamingTheStartupTaskKeepsItTheStartupTask()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        objProject.AddTask("Other", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objProject.Command.RunNewCommand(New CCommand.CTasks_Edit(objProject, "Main", "Start", ""))
        Assert.Equal("Start", objProject.StartupTask.TaskName)
        objProject.Command.Undo()
        Assert.Equal("Main", objProject.StartupTask.TaskName)
    End Sub

    <Fact>
    Public Sub TaskRolesSetAndUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        objProject.AddTask("OnError", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        With objProject.Command
            .RunNewCommand(New CCommand.CTasks_SetErrorTask(objProject, "OnError"))
            Assert.True(objProject.Task("OnError", Nothing).IsErrorTask)
            ' The newest undo entry carries an item type that names the kind of change it reverts.
            Assert.Equal(genmUndoItemType.genmUndoItemTypeSetErrorTask, .UndoStack.Peek.ItemType)
            .RunNewCommand(New CCommand.CTasks_SetStartupTask(objProject, "OnError"))
            Assert.Equal("OnError", objProject.StartupTask.TaskName)
            .Undo()
            Assert.Equal("Main", objProject.StartupTask.TaskName)
            .Undo()
            ' Undoing the error task command clears the role in both places: ErrorTask is Nothing
            ' and the task's own IsErrorTask is False.
            Assert.Null(objProject.ErrorTask)
            Assert.False(objProject.Task("OnError", Nothing).IsErrorTask)
        End With
    End Sub

    <Fact>
    Public Sub VariablesAndCredentialsWithUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        ' CreateNewCredentialObject only builds the credential here, and CCredential_Add is what
        ' puts it in the project.
        Dim objCredential As FOXCore.CCredential = objProject.Credentials.CreateNewCredentialObject("Login")
        Dim lstSelected As List(Of String) = Nothing
        AddHandler objProject.ItemsViewModified, Sub(venmView, lst) lstSelected = lst
        With objProject.Command
            .RunNewCommand(New CCommand.CVariables_Add(objProject, "V1", genmVariableDataType.gintVTypeText, "one", "", genmLanguage.English))
            ' One edit renames V1 to V2 and changes its value from one to two.
            .RunNewCommand(New CCommand.CVariables_Edit(objProject, "V1", "V2", genmVariableDataType.gintVTypeText, "two", "", genmLanguage.English))
            Assert.Equal("two", objProject.Variables.VariableByName("V2").Value)
            .RunNewCommand(New CCommand.CCredential_Add(objProject, New List(Of FOXCore.CCredential) From {objCredential}))
            Assert.True(objProject.Credentials.ExistsByName("Login"))
            .Undo()
            Assert.False(objProject.Credentials.ExistsByName("Login"))
            ' The second undo reverts the variable edit: name V1 and value one come back, and V1
            ' is selected in the view.
            .Undo()
            Assert.Equal("one", objProject.Variables.VariableByName("V1").Value)
            Assert.Equal({"V1"}, lstSelected)
            ' Deleting V1 and undoing it checks the remaining variable command.
            .RunNewCommand(New CCommand.CVariables_Delete(objProject, "V1"))
            Assert.False(objProject.Variables.VariableExists("V1"))
            .Undo()
            Assert.True(objProject.Variables.VariableExists("V1"))
        End With
    End Sub

    <Fact>
    Public Sub ConnectionsOfEachKindAddAndUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim lstCommands As List(Of CCommand.ICommand) = AddConnectionCommands(objProject)
        ' The existence checks follow the order of the add commands, so index 0 belongs to the
        ' first command.
        Dim lstExists As New List(Of Func(Of Boolean)) From {
            Function() objProject.ExcelConnections.ItemExists("A"),
            Function() objProject.EmulatorConnections.ItemExists("A"),
            Function() objProject.FTPConnections.ItemExists("A"),
            Function() objProject.PdfConnections.ItemExists("A"),
            Function() objProject.SlackConnections.ItemExists("A"),
            Function() objProject.NWCConnections.ItemExists("A"),
            Function() objProject.EmailAccounts.ItemExists("A"),
            Function() objProject.SQLConnections.ItemExists("A")}
        For Each objCommand As CCommand.ICommand In lstCommands
            objProject.Command.RunNewCommand(objCommand)
        Next
        Assert.All(lstExists, Sub(fnExists) Assert.True(fnExists()))
        ' One undo per add command, so eight in all.
        For Each objCommand As CCommand.ICommand In lstCommands
            objProject.Command.Undo()
        Next
        Assert.All(lstExists, Sub(fnExists) Assert.False(fnExists()))
        ' The eight undos ran from the last add back to the first. The first add is therefore on
        ' top of the redo stack, and Execute restores only that connection, checked by
        ' lstExists(0).
        objProject.Command.Execute()
        Assert.True(lstExists(0)())
    End Sub

    <Fact>
    Public Sub ConnectionsOfEachKindDeleteAndUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim lstAdd As List(Of CCommand.ICommand) = AddConnectionCommands(objProject)
        For Each objCommand As CCommand.ICommand In lstAdd
            objProject.Command.RunNewCommand(objCommand)
        Next
        ' Two delete commands take letters. The other six take the connection objects, looked up
        ' in the project after the adds.
        Dim lstLetter As New List(Of String) From {"A"}
        Dim lstDelete As New List(Of CCommand.ICommand) From {
            New CCommand.CExcel_DeleteConnection(objProject, lstLetter),
            New CCommand.CEmulator_DeleteConnection(objProject, lstLetter),
            New CCommand.CFtpConnection_Delete(objProject, New List(Of FOXTechFTP.CFtpConnection) From {objProject.FTPConnections.FtpConnection("A")}),
            New CCommand.CPdfConnection_Delete(objProject, New List(Of FOXTechPDF.CPdfConnection) From {objProject.PdfConnections.PdfConnection("A")}),
            New CCommand.CSlackConnection_Delete(objProject, New List(Of FOXTechSlack.CSlackConnection) From {objProject.SlackConnections.SlackConnection("A")}),
            New CCommand.CNWCConnection_Delete(objProject, New List(Of IxsaZo.CNWCConnection) From {objProject.NWCConnections.NWCConnection("A")}),
            New CCommand.CEmailAccount_Delete(objProject, New List(Of GalvaTor.CEmailAccount) From {objProject.EmailAccounts.EmailAccount("A")}),
            New CCommand.CSQLConnection_Delete(objProject, New List(Of LandeZa.CSQLConnection) From {objProject.SQLConnections.SQLConnection("A")})}
        ' The counts follow the same order as the delete commands.
        Dim lstCount As New List(Of Func(Of Integer)) From {
            Function() objProject.ExcelConnections.Count, Function() objProject.EmulatorConnections.Count, Function() objProject.FTPConnections.Count,
            Function() objProject.PdfConnections.Count, Function() objProject.SlackConnections.Count, Function() objProject.NWCConnections.Count,
            Function() objProject.EmailAccounts.Count, Function() objProject.SQLConnections.Count}
        For Each objCommand As CCommand.ICommand In lstDelete
            objProject.Command.RunNewCommand(objCommand)
        Next
        ' New Integer(7) {} is eight zeros, one per kind, so every kind is empty.
        Assert.Equal(New Integer(7) {}, lstCount.Select(Function(fnCount) fnCount()))
        ' Eight undos revert the eight deletes, and each kind is back to one connection, as
        ' Enumerable.Repeat(1, 8) expects.
        For Each objCommand As CCommand.ICommand In lstDelete
            objProject.Command.Undo()
        Next
        Assert.Equal(Enumerable.Repeat(1, 8), lstCount.Select(Function(fnCount) fnCount()))
    End Sub

    ''' <summary>The connection popup's Edit of an FTP, PDF and Slack connection: its settings under the new letter, and undo puts the old back.</summary>
    <Fact>
    Public Sub ConnectionEditsMoveToTheNewLetterAndUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        For Each objCommand As CCommand.ICommand In AddConnectionCommands(objProject)
            objProject.Command.RunNewCommand(objCommand)
        Next
        With objProject.Command
            ' Each edit takes the old letter and a new connection object, and the object's letter
            ' C becomes the new key.
            .RunNewCommand(New CCommand.CFtpConnection_Edit(objProject, "A", New FOXTechFTP.CFtpConnection With {.Letter = "C", .Host = "files.local", .Port = "2121"}))
            .RunNewCommand(New CCommand.CPdfConnection_Edit(objProject, "A", New FOXTechPDF.CPdfConnection With {.Letter = "C", .PdfName = "invoice.pdf"}))
            ' This edit takes the old letter A, the new letter B and the new field values
            ' directly.
            .RunNewCommand(New CCommand.CSlackConnection_Edit(objProject, "A", "B", "ops", "http://127.0.0.1/ops", "note"))
            Assert.Equal({"files.local", "2121"}, {objProject.FTPConnections.FtpConnection("C").Host, objProject.FTPConnections.FtpConnection("C").Port})
            Assert.Equal("invoice.pdf", objProject.PdfConnections.PdfConnection("C").PdfName)
            Assert.Equal("http://127.0.0.1/ops", objProject.SlackConnections.SlackConnection("B").WebhookURL)
            ' After the moves, none of the three kinds has a connection left under A.
            Assert.False(objProject.FTPConnections.ItemExists("A") OrElse objProject.PdfConnections.ItemExists("A") OrElse objProject.SlackConnections.ItemExists("A"))
            ' One undo per edit, reverting them from the last to the first.
            .Undo()
            .Undo()
            .Undo()
        End With
        Assert.Equal("ftp.local", objProject.FTPConnections.FtpConnection("A").Host)
        Assert.Equal("one.pdf", objProject.PdfConnections.PdfConnection("A").PdfName)
        Assert.Equal("http://127.0.0.1/hook", objProject.SlackConnections.SlackConnection("A").WebhookURL)
    End Sub

    ''' <summary>The connection popup's Edit of an NWC connection or email account to a letter that another one holds leaves both as they were.</summary>
    <Fact>
    Public Sub ConnectionEditToATakenLetterLosesNoConnection()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        For Each objCommand As CCommand.ICommand In AddConnectionCommands(objProject)
            objProject.Command.RunNewCommand(objCommand)
        Next
        With objProject.Command
            ' Takes letter B for both kinds first, so the edits below aim at an occupied letter.
            .RunNewCommand(New CCommand.CNWCConnection_Add(objProject, "B", "other", "token2", ""))
            .RunNewCommand(New CCommand.CEmailAccount_Add(objProject, "B", "", False, genmEmailAccountPurpose.SendOnly, "you", "127.0.0.1", "25", False, "", "", False, ""))
            ' The edit also changes the name, so an edit that was applied would show in NWCName or
            ' DisplayName.
            .RunNewCommand(New CCommand.CNWCConnection_Edit(objProject, "A", "B", "renamed", "token", ""))
            .RunNewCommand(New CCommand.CEmailAccount_Edit(objProject, "A", "B", "", False, genmEmailAccountPurpose.SendOnly, "renamed", "127.0.0.1", "25", False, "", "", False, ""))
        End With
        ' A still holds flows and B still holds other: neither connection was renamed, replaced or
        ' lost.
        Assert.Equal({"flows", "other"}, {objProject.NWCConnections.NWCConnection("A").NWCName, objProject.NWCConnections.NWCConnection("B").NWCName})
        Assert.Equal({"me", "you"}, {objProject.EmailAccounts.EmailAccount("A").DisplayName, objProject.EmailAccounts.EmailAccount("B").DisplayName})
    End Sub

    <Fact>
    Public Sub CredentialEditAndDeleteWithUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim objCredential As FOXCore.CCredential = objProject.Credentials.CreateNewCredentialObject("Login")
        objProject.Credentials.AddCredentialByObject(objCredential)
        ' The edit command gets the stored credential and a renamed clone of it.
        Dim objEdited As FOXCore.CCredential = objCredential.Clone
        objEdited.Name = "Admin"
        With objProject.Command
            .RunNewCommand(New CCommand.CCredential_Edit(objProject, objCredential, objEdited))
            Assert.True(objProject.Credentials.ExistsByName("Admin"))
            ' The delete is given the edited object, and a count of 0 confirms it matched the
            ' stored Admin credential.
            .RunNewCommand(New CCommand.CCredential_Delete(objProject, New List(Of FOXCore.CCredential) From {objEdited}))
            Assert.Equal(0, objProject.Credentials.Count)
            ' The first undo restores the credential and the second reverts the rename, so Login
            ' exists again and Admin does not.
            .Undo()
            .Undo()
            Assert.True(objProject.Credentials.ExistsByName("Login"))
            Assert.False(objProject.Credentials.ExistsByName("Admin"))
        End With
    End Sub

    ''' <summary>A quick edit repoints only its technology's steps; undo puts them back, and redo selects each changed step once.</summary>
    <Fact>
    Public Sub QuickEditRepointsOnlyTheConnectionsActions()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim objTask As CTask = objProject.CurrentTask
        Dim lstSelected As List(Of Integer) = Nothing
        AddHandler objProject.ActionsInTaskModified, Sub(strGUID, lst) lstSelected = lst
        ' Adds one SQL action and one Excel action, both with SQL_LETTER A. This shows whether the
        ' quick edit filters by technology.
        For Each venmTechnology As genmTechnology In {genmTechnology.gentSQL, genmTechnology.actExcel}
            Dim objAction As New CAction With {.TargetTechnology = venmTechnology}
            objAction.ExtProp.SetValue("SQL_LETTER", "A")
            objTask.AddAction(objAction, objTask.ActionCount + 1, False)
        Next
        objProject.Command.RunNewCommand(New CCommand.CSQLConnection_QuickEdit(objProject, "B", New List(Of Integer) From {1, 2}, objTask))
        Assert.Equal({"B", "A"}, objTask.Actions.Select(Function(objAction) CStr(objAction.ExtProp.Value("SQL_LETTER"))))
        objProject.Command.Undo()
        Assert.Equal("A", objTask(1).ExtProp.Value("SQL_LETTER"))
        objProject.Command.Execute()
        Assert.Equal({1}, lstSelected)
        objProject.Command.RunNewCommand(New CCommand.CExcel_QuickEditConnection(objProject, "C", New List(Of Integer) From {1, 2}, objTask))
        objProject.Command.Undo()
        objProject.Command.Execute()
        Assert.Equal({2}, lstSelected)
        Assert.Equal("C", objTask(2).ExtProp.Value("EXCELLETTER"))
    End Sub

    <Fact>
    Public Sub LookupListsAddEditDeleteWithUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        Dim objList As New FOXCore.CLookupList With {.Name = "Codes", .Description = "old"}
        Dim objEdited As New FOXCore.CLookupList With {.Name = "Codes2", .Description = "new"}
        With objProject.Command
            .RunNewCommand(New CCommand.CLookupList_Add(objProject, New List(Of FOXCore.CLookupList) From {objList}))
            ' The edit replaces list Codes with the given object, so it is stored as Codes2 with
            ' description new.
            .RunNewCommand(New CCommand.CLookupList_Edit(objProject, "Codes", objEdited))
            Assert.Equal("new", objProject.LookupLists.LookupList("Codes2").Description)
            ' The delete is given the list stored after the edit, found by its new name.
            .RunNewCommand(New CCommand.CLookupList_Delete(objProject, New List(Of FOXCore.CLookupList) From {objProject.LookupLists.LookupList("Codes2")}))
            Assert.False(objProject.LookupLists.ItemExists("Codes2"))
            ' Undo the delete, then undo the edit, and the list is back as Codes with description
            ' old.
            .Undo()
            .Undo()
            Assert.Equal("old", objProject.LookupLists.LookupList("Codes").Description)
            ' The third undo removes the list that was added.
            .Undo()
            Assert.False(objProject.LookupLists.ItemExists("Codes"))
        End With
    End Sub

    <Fact>
    Public Sub ProjectPropertiesAndNotesWithUndo()
        Dim objProject As CProject = ActionCommandTests.NewProject()
        ' AUTHOR is set directly, outside the undo history, so Ann is the value undo must return
        ' to.
        objProject.ProjectProperties.SetValue("AUTHOR", "Ann")
        Dim objEdited As New FOXCore.CProperties
        ' VERSION is set with False, and the Null check below expects it not to reach the
        ' project's properties.
        objEdited.SetValue("AUTHOR", "Bob", True)
        objEdited.SetValue("VERSION", "2", False)
        Dim strPanel As String = Nothing
        AddHandler objProject.ProjectPanelModified, Sub(strResult) strPanel = strResult
        With objProject.Command
            ' The 3 becomes IntegrationPackage.DeploymentVersion, which undo later returns to 0.
            .RunNewCommand(New CCommand.CProjectProperties_Edit(objProject, 3, objEdited))
            Assert.Equal("Bob", objProject.ProjectProperties.Value("AUTHOR"))
            Assert.Null(objProject.ProjectProperties.Value("VERSION"))
            Assert.Equal(3, objProject.IntegrationPackage.DeploymentVersion)
            .RunNewCommand(New CCommand.CProjectProperties_EditNotes(objProject, "hello"))
            ' ProjectPanelModified hands over the new notes text.
            Assert.Equal("hello", strPanel)
            .Undo()
            Assert.Null(objProject.ProjectProperties.Value("PROJECTNOTES"))
            ' Undoing the properties edit restores AUTHOR to Ann and DeploymentVersion to 0
            ' together.
            .Undo()
            Assert.Equal("Ann", objProject.ProjectProperties.Value("AUTHOR"))
            Assert.Equal(0, objProject.IntegrationPackage.DeploymentVersion)
        End With
    End Sub

End Class
