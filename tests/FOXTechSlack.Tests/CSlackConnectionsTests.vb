Imports FOXTechSlack

Public Class CSlackConnectionsTests

    <Fact>
    Public Sub PastedConnectionsTakeTheNextFreeLetter()
        Dim objConnections As New CSlackConnections With {.Dirty = New FOXCore.CDirty}
        objConnections.AddSlackConnection("A", "team", "http://127.0.0.1/hook", "")
        Dim objPasted As New CSlackConnection With {.Letter = "A", .SlackName = "ops"}

        Assert.True(objConnections.GetNextAvailableLetter(objPasted.Letter, "B"))
        Assert.True(objConnections.AddSlackConnectionByObject(objPasted))
        Assert.Equal("ops", objConnections.SlackConnection("C").SlackName)
        Assert.False(objConnections.AddSlackConnection("C", "dup", "", ""))
    End Sub

End Class
