Imports FOXTechFTP

Public Class CFtpConnectionsTests

    <Fact>
    Public Sub EditSetsTheConnectionsSettings()
        Dim objConnections As New CFtpConnections With {.Dirty = New FOXCore.CDirty}
        objConnections.AddFtpConnectionByObject(New CFtpConnection With {.Letter = "A", .Host = "one"})

        objConnections.UpdateFtpConnection("A", "C", "ftp.local", "2121", 1, "GUID-1", "note", True)
        With objConnections.FtpConnection("C")
            Assert.Equal({"ftp.local", "2121", "1", "GUID-1", "note"}, {.Host, .Port, CStr(.LoginType), .CredentialGUID, .Note})
        End With
        Assert.True(objConnections.Dirty.Dirty)
    End Sub

End Class
