Imports System.Diagnostics
Imports System.IO
Imports FOXEnum
Imports FOXProject
Imports FOXSession

Public Class DataAndUnlockTests
    ''' <summary>
    ''' Each test gets its own folder under the temp path because xUnit builds a new class instance
    ''' for every test.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "foxdata-" & Guid.NewGuid.ToString("N"))

    ''' <summary>A session as Foxtrot's frmMain.CreateSession makes it, with a task Main and a variable Who.</summary>
    Private Shared Function NewSession() As CSession
        ' The call is qualified with the module name because this class's own NewSession hides the
        ' module function; an unqualified call would call itself.
        Dim objSession As CSession = modFoxtrotSession.NewSession()
        objSession.Project.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objSession.Project.Variables.AddVariableByName("Who", genmVariableDataType.gintVTypeText, genmLanguage.English, "", "", False)
        Return objSession
    End Function

    Private Shared Sub AssertRunWithoutError(ByVal objSession As CSession)
        ' Runs the whole project and then checks the run's error record.
        objSession.Run.RunScriptProject()
        ' The error description is passed as the assertion message, so a failing run shows why it
        ' failed.
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub

    Private Function AddOpenData(ByVal objSession As CSession, ByVal strFile As String) As CAction
        ' Copies table Orders from the workbook into Orders.accdb in the test folder and
        ' overwrites any existing file, so the test can run more than once.
        Return AddAction(objSession, "Main", genmAction.OpenData, "DIModeProp", genmDataSourceType.genmDataSourceXLS12, "SOURCEFILEPROP", strFile, "TABLENAME", "Orders",
                   "DESTFILE", Path.Combine(mstrDir, "Orders.accdb"), "OVERWRITEDESTFILE", True)
    End Function

    ''' <summary>Open Data of a sheet with a header row gives [!Customer], and logs no error line.</summary>
    <Fact>
    Public Sub OpenDataOfASheetWithAHeaderGivesItsFieldNames()
        ' Trace output goes into objLog, so the test can check afterwards that nothing logged an
        ' ERROR line.
        Dim objLog As New StringWriter
        Dim objListener As New TextWriterTraceListener(objLog)
        Trace.Listeners.Add(objListener)
        Try
            Using objSession As CSession = NewSession()
                AddOpenData(objSession, WriteWorkbook(Path.Combine(mstrDir, "Orders.xlsx"), {"Customer", "Amount"}, {"Ann", 10}, {"Bobby", 200}))
                ' Copies the Customer field of the current record into Who; right after the open,
                ' that is the first data row.
                AddAction(objSession, "Main", genmAction.SetVariable, "genmConstSetVariableDestination", "[%Who]", "genmConstSetVariableValue", "[!Customer]")
                AssertRunWithoutError(objSession)
                ' Ann comes from the first data row, not "Customer" from the header row, so the
                ' header row gave the field names.
                Assert.Equal("Ann", Value(objSession, "Who"))
                ' The two data rows are counted and the header row is not.
                Assert.Equal(2, objSession.DataEng.RecordCount)
            End Using
        Finally
            ' The listener is removed in Finally, so a failed assertion does not leave it on the
            ' shared Trace.Listeners.
            Trace.Listeners.Remove(objListener)
        End Try
        ' Flush before reading, so everything written to the listener has reached objLog.
        objListener.Flush()
        Assert.DoesNotContain("ERROR", objLog.ToString)
    End Sub

    <Fact>
    Public Sub ASavedAndReReadTemplateKeepsItsOutput()
        Using objSession As CSession = NewSession()
            Dim objAction As CAction = AddOpenData(objSession, WriteWorkbook(Path.Combine(mstrDir, "Orders.xlsx"), {"Customer"}, {"Ann"}))
            Dim strTemplate As String = Path.Combine(mstrDir, "Orders.foxdata")
            ' Builds an import template from the Open Data action and writes it to disk.
            objSession.Project.CreateImportTemplateFromAction(objAction, True, False).WriteTemplate(strTemplate)
            ' InputDatabaseType is set before ReadTemplate, on a new object that shares nothing
            ' with the template that was written.
            Dim objRead As New FOXCore.CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstEXL}
            Assert.True(objRead.ReadTemplate(strTemplate))
            ' The output file read back must equal the DESTFILE that AddOpenData gave the action.
            Assert.Equal(Path.Combine(mstrDir, "Orders.accdb"), objRead.DatabaseOutfile)
        End Using
    End Sub

    <Fact>
    Public Sub UnlockWorkstationUnlocksTheStandInAfterALock()
        Using objSession As CSession = NewSession()
            With objSession.Project.Credentials
                ' The credential is named Desk because that is the name the unlock action gives in
                ' UNLOCK_CREDENTIAL.
                Dim objCredential As FOXCore.CCredential = .CreateNewCredentialObject("Desk")
                objCredential.SetPassword("secret")
                .AddCredentialByObject(objCredential)
            End With
            AddAction(objSession, "Main", genmAction.Lock, "LOCK_LOCKTYPE", genmLockType.Wait)
            ' The delay is set to 0, so the unlock does not wait after the lock.
            AddAction(objSession, "Main", genmAction.genmActionUnLockWorkstation, "UNLOCK_CREDENTIAL", "Desk", "const_ActionProperty_IntDelay", 0)
            ' CWorkstationStandIn keeps shared state, so IsLocked is reset here and the count of
            ' earlier Actions is noted.
            FOXWin32API.CWorkstationStandIn.IsLocked = False
            Dim intBefore As Integer = FOXWin32API.CWorkstationStandIn.Actions.Count
            AssertRunWithoutError(objSession)
            Assert.False(FOXWin32API.CWorkstationStandIn.IsLocked)
            Assert.Equal({"LockWorkStation", "Unlock " & Environment.UserDomainName & "\" & Environment.UserName}, FOXWin32API.CWorkstationStandIn.Actions.Skip(intBefore))
        End Using
    End Sub

End Class
