Imports System.IO
Imports FOXEnum
Imports FOXTechHllapi
Imports FOXWin32

''' <summary>
''' Custom definitions are files in the default Emulators folder; each test writes its own and
''' removes them again.
''' </summary>
Public Class CEmulatorDefsTests
    Implements IDisposable

    ''' <summary>
    ''' Eight hex characters of a new GUID tag each test's file names, emulator names, exe name and
    ''' host criteria, so its definitions never match another test's files in the shared folder.
    ''' </summary>
    Private ReadOnly mstrTag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Every file WriteDef writes is listed here, so that Dispose deletes it even when an assertion
    ''' has failed.
    ''' </summary>
    Private ReadOnly mlstFiles As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each strFile As String In mlstFiles
            File.Delete(strFile)
        Next
    End Sub

    ''' <summary>
    ''' Writes one definition with a single supported host as name_tag.ini in the default Emulators
    ''' folder. strHeaderFlag fills the header's EmulatorDef key and strHostCriteria the host's
    ''' SearchCriteria.
    ''' </summary>
    Private Function WriteDef(ByVal strName As String, ByVal strVersion As String, ByVal strHeaderFlag As String, ByVal strHostCriteria As String) As String
        Dim strFile As String = Path.Combine(New CWin32Helper().GetDefaultEmulatorsPath(""), strName & "_" & mstrTag & ".ini")
        File.WriteAllText(strFile, String.Join(Environment.NewLine,
            "[Header]", "EmulatorDef=" & strHeaderFlag, "Version=" & strVersion, "ModifiedDate=2024-03-01",
            "[EmulatorDef]", "EmulatorName=" & strName & mstrTag, "EmulatorType=EMUL_RUMBA_UNIX",
            "ExeFileName=" & mstrTag & ".exe", "DisplayClassName=WindowsForms10.Window.8.app.0.2bf8098_r11_ad1",
            "DisplayClassNameMatchType=PARTIAL_TO_RIGHT", "HllapiType=EHLLAPI_EHLLAPI", "HllapiFileName=ehlapi32.dll",
            "CoordinatesReturned=EMUL_COORDINATES_ZERO_BASED",
            "[SupportedHosts]", "Count=1", "[SupportedHost1]", "HostName=Mainframe", "SearchCriteria=" & strHostCriteria))
        mlstFiles.Add(strFile)
        Return strFile
    End Function

    <Fact>
    Public Sub New_AddsCustomDefinitionsReadFromEmulatorFiles()
        ' Only this file's header says EmulatorDef=True, so it is the one definition the search
        ' should find.
        WriteDef("Custom", "1.0", "True", "READY " & mstrTag)
        WriteDef("NotADef", "1.0", "False", "other " & mstrTag)

        Dim objDefs As New CEmulatorDefs
        Dim lstFound As New List(Of CEmulatorDef)

        ' The exe was written in lower case and is searched in upper case, so the name match
        ' ignores case.
        Assert.True(objDefs.FindAllEmulDefsWithMatchingExeName(mstrTag & ".EXE", lstFound))
        Dim objDef As CEmulatorDef = Assert.Single(lstFound)
        Assert.Equal("Custom" & mstrTag, objDef.EmulatorName)
        Assert.Equal(genmEmulatorType.EMUL_RUMBA_UNIX, objDef.EmulatorType)
        ' The class name was written with the suffix ".0.2bf8098_r11_ad1" and reads back cut off
        ' after "WindowsForms10.Window.8.app".
        Assert.Equal("WindowsForms10.Window.8.app", objDef.DisplayClassName)
        Assert.Equal(genmClassNameMatchType.PARTIAL_TO_RIGHT, objDef.DisplayClassNameMatchType)
        Assert.Equal(genmEmulCoordinates.EMUL_COORDINATES_ZERO_BASED, objDef.CoordinatesReturned)
        Assert.Equal("READY " & mstrTag, objDef.SupportedHosts(1).SearchCriteria)
        Assert.True(objDef.SupportedHosts(1).Enabled)
        ' The built-in Rumba Unix entry keeps the first place for its type.
        Assert.Equal("WdDspPag.Bin", objDefs(genmEmulatorType.EMUL_RUMBA_UNIX).ExeFileName)
    End Sub

    <Fact>
    Public Sub ClashingHosts_OnlyTheMostRecentDefinitionKeepsItsHost()
        WriteDef("Old", "1.0", "True", "SIGNON " & mstrTag)
        ' Both criteria differ only in case, so the two hosts clash; the definition with Version
        ' 2.1 keeps its host enabled and the one with 1.0 loses it.
        WriteDef("New", "2.1", "True", "signon " & mstrTag)

        Dim objDefs As New CEmulatorDefs
        Dim lstFound As New List(Of CEmulatorDef)
        objDefs.FindAllEmulDefsWithMatchingExeName(mstrTag & ".exe", lstFound)

        Assert.Equal(2, lstFound.Count)
        Assert.False(lstFound.Single(Function(d) d.Version = "1.0").SupportedHosts(1).Enabled)
        Assert.True(lstFound.Single(Function(d) d.Version = "2.1").SupportedHosts(1).Enabled)
        ' Each definition found counts both of the files that share its exe name.
        Assert.Equal(2, lstFound(0).NumEmulDefsWithSameExeFileName)
    End Sub

End Class
