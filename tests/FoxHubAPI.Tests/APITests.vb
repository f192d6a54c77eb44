Imports FoxHubAPI
Imports FOXEnum

' The listener and the application's end hold fixed ports, so these run one after another.
<Collection("API ports")>
Public Class APITests

    <Fact>
    Public Sub ARequestReachesTheHubAndItsAnswerComesBack()
        ' Both clients are disposed when this block ends, before the next test in the same
        ' collection starts on the same fixed ports.
        Using objListener As New CHubAPIListener, objClient As New FoxHubAPIClient
            Dim objSeen As APIEventArgs = Nothing
            ' The handler keeps the event arguments for the assertions below and sets the reply by
            ' copying the second request parameter: sending {"1.0", 42} should bring back a reply
            ' whose element 1 is 42.
            AddHandler objListener.APIEvent, Sub(sender, e)
                                                 objSeen = e
                                                 e.Response = New Object() {"1.0", e.Parameters(1)}
                                             End Sub
            ' SendRequest returns Object, so the reply is cast back to the array the handler
            ' built.
            Dim aryAnswer As Object() = CType(objClient.SendRequest("localhost", genmFoxHubAPITransactionEventType.GetQueueItemDetails, New Object() {"1.0", 42}), Object())
            Assert.Equal(genmFoxHubAPITransactionEventType.GetQueueItemDetails, objSeen.TransactionType)
            Assert.Equal(42, CInt(aryAnswer(1)))
        End Using
    End Sub

    <Fact>
    Public Sub NoHubListeningIsAnError()
        Using objClient As New FoxHubAPIClient
            ' No listener is created in this test, so the request has nowhere to go and must
            ' throw; ThrowsAny passes for any exception type.
            Assert.ThrowsAny(Of Exception)(Sub() objClient.SendRequest("localhost", genmFoxHubAPITransactionEventType.CheckHubManagerStatus, Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub TheApplicationHearsItsQueueItemCompleted()
        Using objApp As New FoxHubAPIClient
            Dim intCompleted As Integer = 0
            ' The handler stores the queue item id it receives, so intCompleted changes from 0
            ' only if the event is raised.
            AddHandler objApp.QueueItemCompleted, Sub(intID) intCompleted = intID
            objApp.ListenForCompletedQueueItems()
            ' The assertion on the next line expects the event to have fired by the time
            ' QueueItemCompleted returns True.
            Assert.True(New CAppAPIClient(Environment.MachineName).QueueItemCompleted(7))
            Assert.Equal(7, intCompleted)
        End Using
        ' The application client has been disposed by now, so nothing hears the call, and it must
        ' return False rather than throw.
        Assert.False(New CAppAPIClient("localhost").QueueItemCompleted(8))
    End Sub

End Class
