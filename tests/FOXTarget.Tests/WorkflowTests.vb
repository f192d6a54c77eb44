Imports System.Net
Imports System.Net.Sockets
Imports WorkflowCloud

''' <summary>
''' CWorkflowCloudServer takes the HTTP calls the action makes over loopback and records each
''' workflow instance it starts, so the test can inspect what arrived.
''' </summary>
Public Class WorkflowTests
    <Fact>
    Public Sub RunWorkflow_StartsTheWorkflowWithTheTranslatedStartData()
        ' Binding port 0 makes the OS pick a free port, and the listener is stopped again right
        ' away so the server can bind that port.
        Dim objFree As New TcpListener(IPAddress.Loopback, 0)
        objFree.Start()
        Dim intPort As Integer = CType(objFree.LocalEndpoint, IPEndPoint).Port
        objFree.Stop()
        Using objServer As New CWorkflowCloudServer(intPort, "tok-9")
            objServer.Start()
            ' The target is pointed at the server through IXSAZO_API_URL, which is set before the
            ' action runs.
            Environment.SetEnvironmentVariable("IXSAZO_API_URL", objServer.BaseUrl)
            Dim objSession = NewSession()
            objSession.Project.NWCConnections.AddNWCConnection("N", "Cloud", "tok-9", "")
            AddVariable(objSession, "Amount", "12.5")
            AddVariable(objSession, "Instance")

            Assert.True(objSession.Target.Target_None.Execute_RunWorkflow(NewAction("NWC_LETTER", "N", "RUNWORKFLOWWORKFLOWID", "wf-invoice",
                "RUNWORKFLOWSAVETO", True, "RUNWORKFLOWSAVETOLOC", "Instance",
                "RUNWORKFLOWSTARTDATAFIELDLABEL0", "Urgent", "RUNWORKFLOWSTARTDATAFIELDVALUE0", "true",
                "RUNWORKFLOWSTARTDATAFIELDLABEL1", "Amount", "RUNWORKFLOWSTARTDATAFIELDVALUE1", "[%Amount]")), objSession.Run.RunSettings.Error_Action.ErrorDesc)

            Dim objInstance As CWorkflowInstance = objServer.Instances.Single
            ' The label "Amount" arrives as the key se_amount, and the value token [%Amount] is
            ' translated to the variable's 12.5 and sent as a number.
            Assert.Equal(12.5, CDbl(objInstance.StartData("startData")("se_amount")))
            Assert.True(CBool(objInstance.StartData("startData")("se_urgent")))
            Assert.NotNull(objInstance.StartData("options"))
            ' The started instance's ID is written into the variable that RUNWORKFLOWSAVETOLOC
            ' names, here Instance.
            Assert.Contains(objInstance.ID, Value(objSession, "Instance"))
        End Using
    End Sub
End Class
