Imports System.IO
Imports FOXClientLicense
Imports FOXEnum

''' <summary>The licence checks run against the refusing stand-ins (stubs/LicenseEngine, stubs/LicenseServer).</summary>
Public Class CLicenseActivationHelperTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh temporary folder holding a licence file whose text is not a real
    ''' licence, and the helper asked to check it must refuse, reporting through its ByRef arguments
    ''' the startup step to go to next and a message for the user. xUnit builds a new instance per
    ''' test, so the constructor and Dispose wrap every test. The folder name carries a new GUID so
    ''' that concurrent runs never share a folder.
    ''' </summary>
    Private ReadOnly mstrDir As String = Path.Combine(Path.GetTempPath(), "foxlic_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The no-internet test reuses this Win32 helper for the ProtPlus helper it builds.
    ''' </summary>
    Private ReadOnly mobjHelper As New CLicenseActivationHelper With {.FTWin32Helper = New FOXWin32.CWin32Helper, .LicenseActivation = New CLicense}

    Public Sub New()
        Directory.CreateDirectory(mstrDir)
        ' The file exists under the expected name but cannot be read as a licence, which is the
        ' point where each check refuses.
        File.WriteAllText(Path.Combine(mstrDir, modLicense.FT_LIC_FILE_NAME), "licence file")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrDir, True)
    End Sub

    <Fact>
    Public Sub VerifyLicense_RefusesAtTheLicenceFileWithExitStep()
        Dim strMsg As String = "", enmStep As menmStartupStep = menmStartupStep.ssNone
        ' A False result comes with the exit step and a message naming the licensing library as
        ' invalid.
        Assert.False(mobjHelper.VerifyLicense(mstrDir, False, strMsg, enmStep))
        Assert.Equal(menmStartupStep.enmStep_Exit, enmStep)
        Assert.StartsWith("Invalid Licensing Library.", strMsg)
    End Sub

    <Fact>
    Public Sub VerifyLicenseNoInternet_RefusesTheUnreadFile()
        Dim objPPLicHelper As New CProtPlusLicenseHelper With {.FTWin32Helper = mobjHelper.FTWin32Helper}
        ' The file is queried first so that the no-internet check receives a helper that has
        ' already failed to read it.
        Assert.False(objPPLicHelper.QueryLicenseFile(mstrDir))
        Dim strMsg As String = "", enmStep As menmStartupStep = menmStartupStep.ssNone
        Assert.False(mobjHelper.VerifyLicense_NoInternet(objPPLicHelper, mstrDir, "", Environment.MachineName, strMsg, enmStep))
        Assert.Equal(menmStartupStep.SS_ActivateProduct, enmStep)
        Assert.Contains("has been disabled", strMsg)
    End Sub

    <Fact>
    Public Sub IsBotflowActivated_ServerKnowsNoProductKey()
        Dim blnActivated As Boolean = True, strMsg As String = "", enmStep As menmStartupStep = menmStartupStep.ssNone
        ' blnActivated starts True, so the assertion below proves the call cleared it. The return
        ' value 0 pairs with the ErrorOccured step.
        Assert.Equal(0, mobjHelper.IsBotflowActivated("ABCD-1234", mstrDir, "", Environment.MachineName, blnActivated, Nothing, strMsg, enmStep))
        Assert.False(blnActivated)
        Assert.Equal(menmStartupStep.ErrorOccured, enmStep)
        Assert.StartsWith("The Product Key, ABCD-1234, is invalid.", strMsg)
    End Sub

    <Fact>
    Public Sub LicensePath_NamingNoMachine_StillGivesAMachineName()
        ' Covers an empty path and a server-style path with forward slashes. Neither may leave
        ' MachineName empty.
        For Each strPath As String In {"", "//server/licences"}
            mobjHelper.LicensePath = strPath
            Assert.NotEqual("", mobjHelper.MachineName)
        Next
    End Sub

End Class
