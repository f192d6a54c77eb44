Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports FOXEnum
Imports FOXProject
Imports FOXSession

Public Class DataAndUnlockTests
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "foxdata-" & Guid.NewGuid.ToString("N"))

    ''' <summary>A session as Foxtrot's frmMain.CreateSession makes it, with a task Main and a variable Who.</summary>
    Private Shared Function NewSession() As CSession
        Dim objSession As New CSession With {.LanguageEngine = New FOXLanguage.CLanguage}
        Dim objStarter As New CSessionStarter(objSession, New FOXDiag.CDiag(False), New FOXThemes.CTheme, New ImageList) With {
            .BuildDef = New FOXCore.CBuildDef, .AppExeName = "Foxtrot.exe"}
        objStarter.InitializePaths()
        objStarter.StartSessionHistoryRecord()
        objStarter.SetUsers()
        objSession.Project.AddTask("Main", genmTaskType.taskNormal, "", "", "", False, False, False, False, False)
        objSession.Project.Variables.AddVariableByName("Who", genmVariableDataType.gintVTypeText, genmLanguage.English, "", "", False)
        Return objSession
    End Function

    Private Shared Function Add(ByVal objSession As CSession, ByVal venmType As genmAction, ParamArray arrNameValues() As Object) As CAction
        Dim objAction As New CAction With {.ActionType = venmType}
        For intCnt As Integer = 0 To arrNameValues.Length - 2 Step 2
            objAction.ExtProp.SetValue(CStr(arrNameValues(intCnt)), arrNameValues(intCnt + 1))
        Next
        Dim objTask As CTask = objSession.Project.Task("Main", Nothing)
        objTask.AddAction(objAction, objTask.ActionCount + 1, False)
        Return objAction
    End Function

    Private Shared Sub AssertRunWithoutError(ByVal objSession As CSession)
        objSession.Run.RunScriptProject()
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub

    ''' <summary>An .xlsx whose sheet Orders holds the rows given (text in shared strings, numbers as numbers).</summary>
    Private Function WriteWorkbook(ParamArray arrRows()() As Object) As String
        Const strNS As String = "xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"""
        Directory.CreateDirectory(mstrDir)
        Dim strFile As String = Path.Combine(mstrDir, "Orders.xlsx")
        Dim lstStrings As New List(Of String)
        Dim objRows As New Text.StringBuilder
        For intRow As Integer = 0 To arrRows.Length - 1
            objRows.Append("<row r=""" & (intRow + 1) & """>")
            For intCol As Integer = 0 To arrRows(intRow).Length - 1
                Dim strRef As String = ChrW(AscW("A"c) + intCol) & (intRow + 1)
                If TypeOf arrRows(intRow)(intCol) Is String Then
                    lstStrings.Add(CStr(arrRows(intRow)(intCol)))
                    objRows.Append("<c r=""" & strRef & """ t=""s""><v>" & (lstStrings.Count - 1) & "</v></c>")
                Else
                    objRows.Append("<c r=""" & strRef & """><v>" & CDbl(arrRows(intRow)(intCol)).ToString(Globalization.CultureInfo.InvariantCulture) & "</v></c>")
                End If
            Next
            objRows.Append("</row>")
        Next
        Using objZip As New ZipArchive(File.Create(strFile), ZipArchiveMode.Create)
            Dim Put = Sub(strEntry As String, strXml As String)
                          Using objWriter As New StreamWriter(objZip.CreateEntry(strEntry).Open())
                              objWriter.Write(strXml)
                          End Using
                      End Sub
            Put("xl/workbook.xml", "<workbook " & strNS & " xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Orders"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Put("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Target=""worksheets/sheet1.xml""/></Relationships>")
            Put("xl/sharedStrings.xml", "<sst " & strNS & ">" & String.Concat(lstStrings.Select(Function(s) "<si><t>" & s & "</t></si>")) & "</sst>")
            Put("xl/worksheets/sheet1.xml", "<worksheet " & strNS & "><sheetData>" & objRows.ToString & "</sheetData></worksheet>")
        End Using
        Return strFile
    End Function

    Private Function AddOpenData(ByVal objSession As CSession, ByVal strFile As String) As CAction
        Return Add(objSession, genmAction.OpenData, "DIModeProp", genmDataSourceType.genmDataSourceXLS12, "SOURCEFILEPROP", strFile, "TABLENAME", "Orders",
                   "DESTFILE", Path.Combine(mstrDir, "Orders.accdb"), "OVERWRITEDESTFILE", True)
    End Function

    ''' <summary>Open Data of a sheet with a header row gives [!Customer], and logs no error line.</summary>
    <Fact>
    Public Sub OpenDataOfASheetWithAHeaderGivesItsFieldNames()
        Dim objLog As New StringWriter
        Dim objListener As New TextWriterTraceListener(objLog)
        Trace.Listeners.Add(objListener)
        Try
            Using objSession As CSession = NewSession()
                AddOpenData(objSession, WriteWorkbook({"Customer", "Amount"}, {"Ann", 10}, {"Bobby", 200}))
                Add(objSession, genmAction.SetVariable, "genmConstSetVariableDestination", "[%Who]", "genmConstSetVariableValue", "[!Customer]")
                AssertRunWithoutError(objSession)
                Assert.Equal("Ann", objSession.Project.Variables.VariableByName("Who").Value(False).ToString)
                Assert.Equal(2, objSession.DataEng.RecordCount)
            End Using
        Finally
            Trace.Listeners.Remove(objListener)
        End Try
        objListener.Flush()
        Assert.DoesNotContain("ERROR", objLog.ToString)
    End Sub

    <Fact>
    Public Sub ASavedAndReReadTemplateKeepsItsOutput()
        Using objSession As CSession = NewSession()
            Dim objAction As CAction = AddOpenData(objSession, WriteWorkbook({"Customer"}, {"Ann"}))
            Dim strTemplate As String = Path.Combine(mstrDir, "Orders.foxdata")
            objSession.Project.CreateImportTemplateFromAction(objAction, True, False).WriteTemplate(strTemplate)
            Dim objRead As New FOXCore.CImportTemplate With {.InputDatabaseType = genmDataSourceType.dstEXL}
            Assert.True(objRead.ReadTemplate(strTemplate))
            Assert.Equal(Path.Combine(mstrDir, "Orders.accdb"), objRead.DatabaseOutfile)
        End Using
    End Sub

    <Fact>
    Public Sub UnlockWorkstationUnlocksTheStandInAfterALock()
        Using objSession As CSession = NewSession()
            With objSession.Project.Credentials
                Dim objCredential As FOXCore.CCredential = .CreateNewCredentialObject("Desk")
                objCredential.SetPassword("secret")
                .AddCredentialByObject(objCredential)
            End With
            Add(objSession, genmAction.Lock, "LOCK_LOCKTYPE", genmLockType.Wait)
            Add(objSession, genmAction.genmActionUnLockWorkstation, "UNLOCK_CREDENTIAL", "Desk", "const_ActionProperty_IntDelay", 0)
            FOXWin32API.CWorkstationStandIn.IsLocked = False
            Dim intBefore As Integer = FOXWin32API.CWorkstationStandIn.Actions.Count
            AssertRunWithoutError(objSession)
            Assert.False(FOXWin32API.CWorkstationStandIn.IsLocked)
            Assert.Equal({"LockWorkStation", "Unlock " & Environment.UserDomainName & "\" & Environment.UserName}, FOXWin32API.CWorkstationStandIn.Actions.Skip(intBefore))
        End Using
    End Sub

End Class
