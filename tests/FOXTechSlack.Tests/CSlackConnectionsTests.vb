Imports FOXTechSlack

Public Class CSlackConnectionsTests

    <Fact>
    Public Sub AddedConnectionIsEditedUnderItsLetter()
        Dim objConnections As New CSlackConnections With {.Dirty = New FOXCore.CDirty}
        objConnections.AddSlackConnection("a", "team", "http://127.0.0.1/hook", "")

        objConnections.UpdateSlackConnection("A", "B", "ops", "http://127.0.0.1/ops", "note")
        With objConnections.SlackConnection("B")
            Assert.Equal({"ops", "http://127.0.0.1/ops", "note"}, {.SlackName, .WebhookURL, .Note})
        End With
        Assert.True(objConnections.Dirty.Dirty)
    End Sub

End Class
