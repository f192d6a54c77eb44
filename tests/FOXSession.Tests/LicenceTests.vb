Imports FOXSession

Public Class LicenceTests
    <Fact>
    Public Sub SessionDoesNotStartWithoutALicence()
        ' The session is made with the parameterless constructor, not through NewSession, so
        ' nothing is set up beyond what the starter does.
        Dim objSession As New CSession
        Using objStarter As New CSessionStarter(objSession, New FOXDiag.CDiag, New FOXThemes.CTheme, New System.Windows.Forms.ImageList)
            objStarter.BuildDef = New FOXCore.CBuildDef
            objStarter.AppExeName = "Foxtrot.exe"
            objStarter.InitializePaths()
            Dim strMsg As String = ""
            ' StartSession returns False and fills strMsg with a message naming the Licensing
            ' Library.
            Assert.False(objStarter.StartSession(strMsg))
            Assert.Contains("Licensing Library", strMsg)
            ' The shared licensed flag is still False after the failed start.
            Assert.False(FOXClientLicense.modLicense.gblnLicensed)
        End Using
    End Sub

    <Fact>
    Public Sub HubDoesNotListenForBotsWithoutALicence()
        Dim objHub As New CMgrSession(New FOXDiag.CDiag)
        Using objStarter As New CSessionStarter(objHub, New FOXDiag.CDiag, New FOXThemes.CTheme, New System.Windows.Forms.ImageList)
            objStarter.BuildDef = New FOXCore.CBuildDef
            objStarter.AppExeName = "FoxHub.exe"
            objStarter.InitializePaths()
            ' The hub's start uses the overload without a message and must also return False.
            Assert.False(objStarter.StartSession())
            ' TcpListener.Start throws if another socket holds this port, so the test fails if the
            ' hub left a listener on it.
            Dim objPort As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 12650)
            objPort.Start()
            objPort.Stop()
        End Using
    End Sub
End Class
