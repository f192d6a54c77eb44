Imports System.IO
Imports FOXWin32

Public Class CWin32HelperTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temp folder, named by a GUID. The constructor creates it,
    ''' and Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "foxwin32_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mobjHelper As New CWin32Helper

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrDir, True)
    End Sub

    <Fact>
    Public Sub IniWriteThenRead_AsImportTemplateSavesAndLoads()
        Dim strFile As String = mobjHelper.FinishPath(mstrDir, "template.foxdata")
        ' The file does not exist yet, so the first write has to create it.
        mobjHelper.WritePrivateProfileString("General", "Count", "3", strFile)
        mobjHelper.WritePrivateProfileString("F1", "Name", "CUSTNO", strFile)
        ' Writing Count a second time replaces its value instead of adding a line, as the count of
        ' "Count=" lines at the end confirms.
        mobjHelper.WritePrivateProfileString("General", "Count", "4", strFile)
        ' Section and key are found with "general" and "COUNT", so their match ignores case.
        Assert.Equal("4", mobjHelper.GetPrivateProfileString("general", "COUNT", "0", strFile))
        Assert.Equal("CUSTNO", mobjHelper.GetPrivateProfileString("F1", "Name", "", strFile))
        Assert.Equal(1, File.ReadAllLines(strFile).Count(Function(l) l.StartsWith("Count=")))
    End Sub

    <Fact>
    Public Sub IniRead_GivesDefaultForMissingFileSectionOrKey()
        Dim strFile As String = Path.Combine(mstrDir, "FTSessionControl.cfg")
        ' The file has not been written yet, so the default comes back.
        Assert.Equal("NO_SERVER_PATH", mobjHelper.GetPrivateProfileString("SessionMgr", "Server", "NO_SERVER_PATH", strFile))
        mobjHelper.WritePrivateProfileString("PATHS", "UsersPath", "/data", strFile)
        ' UsersPath exists only under PATHS, so asking for it in SessionMgr gives the default.
        Assert.Equal("x", mobjHelper.GetPrivateProfileString("SessionMgr", "UsersPath", "x", strFile))
        Assert.Equal("x", mobjHelper.GetPrivateProfileString("PATHS", "Missing", "x", strFile))
    End Sub

    <Fact>
    Public Sub FinishPath_JoinsWithOneSeparatorAndMapsBackslashes()
        Dim chrSep As Char = Path.DirectorySeparatorChar
        Assert.Equal("a" & chrSep & "FTSystem.mdb", mobjHelper.FinishPath("a", "FTSystem.mdb"))
        Assert.Equal("a" & chrSep & "FTSystem.mdb", mobjHelper.FinishPath("a" & chrSep, "FTSystem.mdb"))
        ' A backslash in the second part becomes the platform separator. For example,
        ' "System\FTES" turns into System/FTES under a / separator.
        Assert.Equal("lic" & chrSep & "System" & chrSep & "FTES", mobjHelper.FinishPath("lic", "System\FTES"))
    End Sub

    <Fact>
    Public Sub GetPathElements_SplitsFolderNameAndExtension()
        Dim strDir As String = "", strName As String = "", strExt As String = "", strTable As String = ""
        Dim strFull As String = mobjHelper.FinishPath(mstrDir, "Sales.dbf")
        mobjHelper.GetPathElements(strFull, strDir, strName, strExt, strTable, False)
        Assert.Equal("Sales", strName)
        Assert.Equal(".dbf", strExt)
        Assert.Equal("Sales", strTable)
        ' The folder part keeps its trailing separator, so joining folder, name and extension
        ' gives back the full path.
        Assert.Equal(strFull, strDir & strName & strExt)
    End Sub

    <Fact>
    Public Sub CompareVersion_LowerAndNewerOrEqual()
        ' 1.9.9 is lower than 2.0.0 because the major part decides first.
        Assert.True(mobjHelper.CompareVersion(1, 9, 9, FOXEnum.genmVersionComparison.enmFirstVersionLowerThanSecond, 2, 0, 0))
        Assert.False(mobjHelper.CompareVersion(2, 0, 0, FOXEnum.genmVersionComparison.enmVersionLess, 2, 0, 0))
        ' Equal versions count as newer-or-equal but not as less. 2.0.1 is neither newer than nor
        ' equal to 2.1.0, because the minor part 0 is below 1.
        Assert.True(mobjHelper.CompareVersion(2, 0, 0, FOXEnum.genmVersionComparison.enmVersionNewer_EqualTo, 2, 0, 0))
        Assert.False(mobjHelper.CompareVersion(2, 0, 1, FOXEnum.genmVersionComparison.enmVersionNewer_EqualTo, 2, 1, 0))
    End Sub

    <Fact>
    Public Sub UnlockIsRunnableOnlyWhileTheUnlockFeatureIsNotBlocked()
        ' The Finally block turns the credential provider back off even when an assertion fails,
        ' so the workstation's unlock is not left blocked after the test.
        Try
            mobjHelper.ToggleCredentialProvider(True)
            Assert.False(mobjHelper.IsUnlockWorkstationRunnable())
            mobjHelper.ToggleCredentialProvider(False)
            Assert.True(mobjHelper.IsUnlockWorkstationRunnable())
        Finally
            mobjHelper.ToggleCredentialProvider(False)
        End Try
    End Sub

End Class
