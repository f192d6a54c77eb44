Imports FOXEnum
Imports FOXTechHllapi

Public Class CEmulatorConnectionsTests

    <Fact>
    Public Sub OnlyANewEmulatorHostOrLetterRequiresPublishing()
        ' A CPublish is attached up front so that the updates below have a RequiresPublishing flag
        ' to set.
        Dim objConnections As New CEmulatorConnections With {.Publish = New FOXCore.CPublish}
        objConnections.AddEmulatorConnection("A", genmEmulatorType.EMUL_AVIVA, 0, "host", "")
        objConnections.Publish.RequiresPublishing = False

        ' Changing only the host text, from "host" to "renamed", leaves the flag clear; changing
        ' the emulator type on the next update sets it.
        objConnections.UpdateEmulatorConnection("A", "A", genmEmulatorType.EMUL_AVIVA, 0, "renamed", "")
        Assert.False(objConnections.Publish.RequiresPublishing)
        objConnections.UpdateEmulatorConnection("A", "A", genmEmulatorType.EMUL_BLUEZONE_AS400, 0, "renamed", "")
        Assert.True(objConnections.Publish.RequiresPublishing)
    End Sub

End Class
