''' <summary>
''' Logs off, restarts or shuts down the workstation. Here the workstation is FOXWin32API's
''' stand-in, which records the request; the real machine is left running.
''' </summary>
Public Class CShutdown

    Public Function LogOff(Optional ByVal blnForce As Boolean = False) As Boolean
        FOXWin32API.CWorkstationStandIn.RecordAction("LogOff" & If(blnForce, " Force", ""))
        Return True
    End Function

    Public Function Reboot(Optional ByVal blnForce As Boolean = False) As Boolean
        FOXWin32API.CWorkstationStandIn.RecordAction("Reboot" & If(blnForce, " Force", ""))
        Return True
    End Function

    Public Function ShutDown(Optional ByVal blnForce As Boolean = False) As Boolean
        FOXWin32API.CWorkstationStandIn.RecordAction("ShutDown" & If(blnForce, " Force", ""))
        Return True
    End Function
End Class
