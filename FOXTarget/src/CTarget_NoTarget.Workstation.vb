''' <summary>
''' Sleep and hibernate act on the workstation stand-in (FOXWin32API.CWorkstationStandIn), never
''' on this machine's power.
''' </summary>
Partial Public Class CTarget_NoTarget
    Private Function SetSuspendState(ByVal venmState As PowerState, ByVal blnForce As Boolean, ByVal blnDisableWakeEvent As Boolean) As Boolean
        FOXWin32API.CWorkstationStandIn.RecordAction(If(venmState = PowerState.Hibernate, "Hibernate", "Sleep") & If(blnForce, " Force", ""))
        Return True
    End Function
End Class
