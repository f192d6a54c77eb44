Imports FOXTechFTP

Public Class CFtpConnectionsTests

    <Fact>
    Public Sub EditMovesTheConnectionToAFreeLetterOnly()
        Dim objConnections As New CFtpConnections With {.Dirty = New FOXCore.CDirty}
        objConnections.AddFtpConnectionByObject(New CFtpConnection With {.Letter = "A", .Host = "one"})
        objConnections.AddFtpConnectionByObject(New CFtpConnection With {.Letter = "B", .Host = "two"})

        objConnections.UpdateFtpConnection("A", "C", "ftp.local", "2121", 1, "GUID-1", "note", True)
        Assert.False(objConnections.ItemExists("A"))
        Assert.Equal("ftp.local", objConnections.FtpConnection("C").Host)
        Assert.True(objConnections.Dirty.Dirty)

        objConnections.UpdateFtpConnection("C", "B", "other", "21", 0, "", "", True)
        Assert.Equal("ftp.local", objConnections.FtpConnection("C").Host)
        Assert.Equal("two", objConnections.FtpConnection("B").Host)
    End Sub

End Class
