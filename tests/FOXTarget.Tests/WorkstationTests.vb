Imports FOXWin32API

Public Class WorkstationTests
    <Fact>
    Public Sub Lock_ReachesTheWorkstationStandIn()
        Dim objSession = NewSession()
        CWorkstationStandIn.IsLocked = False
        Dim intBefore As Integer = CWorkstationStandIn.Actions.Count

        Assert.True(objSession.Target.Target_None.Execute_Lock(NewAction("LOCK_LOCKTYPE", 0)))

        Assert.True(CWorkstationStandIn.IsLocked)
        Assert.Equal("LockWorkStation", CWorkstationStandIn.Actions.Skip(intBefore).Single)
    End Sub
End Class
