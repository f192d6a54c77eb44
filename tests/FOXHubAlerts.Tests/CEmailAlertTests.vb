Imports FOXHubAlerts
Imports GalvaTor

Public Class CEmailAlertTests

    <Fact>
    Public Sub CopyingAnAlertAccountTakesItsAlertSettings()
        Dim objSaved As New CEmailAlert
        objSaved.CopyFromEmailAccountObject(New CEmailAlert With {.Email = "foxmail@localhost", .SMTPServer = "127.0.0.1", .SendAlerts = True, .AlertsTo = "ops@localhost", .AlertsCC = "cc@localhost"}, False)
        Assert.Equal("127.0.0.1", objSaved.SMTPServer)
        Assert.True(objSaved.SendAlerts)
        Assert.Equal("ops@localhost", objSaved.AlertsTo)
        Assert.Equal("cc@localhost", objSaved.AlertsCC)
    End Sub

    <Fact>
    Public Sub CopyingAPlainAccountKeepsTheAlertSettings()
        Dim objSaved As New CEmailAlert With {.SendAlerts = True, .AlertsTo = "ops@localhost"}
        objSaved.CopyFromEmailAccountObject(New CEmailAccount With {.SMTPServer = "127.0.0.1"}, False)
        Assert.Equal("127.0.0.1", objSaved.SMTPServer)
        Assert.True(objSaved.SendAlerts)
        Assert.Equal("ops@localhost", objSaved.AlertsTo)
    End Sub

End Class
