Imports System.Runtime.Remoting.Channels
Imports FOXEnum

''' <summary>
''' A request to the hub's API; the handler sets Response.
''' </summary>
Public Class APIEventArgs
    Inherits EventArgs

    Public Property TransactionType As genmFoxHubAPITransactionEventType
    Public Property Parameters As Object()
    Public Property Response As Object
End Class

''' <summary>
''' The hub's API: listens from the moment it is made and raises APIEvent for each request.
''' </summary>
Public Class CHubAPIListener
    Implements IDisposable

    Private mobjChannel As IChannel
    Private mobjEndpoint As CAPIEndpoint

    Public Event APIEvent(ByVal sender As Object, ByVal e As APIEventArgs)

    Public Sub New()
        mobjEndpoint = New CAPIEndpoint With {.Handler = AddressOf HandleRequest}
        mobjChannel = Listen(gintHUB_API_PORT, gstrHUB_API_URI, mobjEndpoint)
    End Sub

    Private Function HandleRequest(ByVal intType As Integer, ByVal aryParams As Object()) As Object
        Dim e As New APIEventArgs With {.TransactionType = CType(intType, genmFoxHubAPITransactionEventType), .Parameters = aryParams}
        RaiseEvent APIEvent(Me, e)
        Return e.Response
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Close(mobjChannel, mobjEndpoint)
        mobjChannel = Nothing
        mobjEndpoint = Nothing
    End Sub
End Class

''' <summary>
''' What an application uses to send its requests to a hub's API, and to hear when its queue
''' items are done (after ListenForCompletedQueueItems).
''' </summary>
Public Class FoxHubAPIClient
    Implements IDisposable

    Private mobjChannel As IChannel
    Private mobjEndpoint As CAPIEndpoint

    Public Event QueueItemCompleted(ByVal intQueueItemID As Integer)

    ''' <summary>
    ''' Sends one request to the hub on strHubComputerName and returns its answer; throws when no hub answers.
    ''' </summary>
    Public Function SendRequest(ByVal strHubComputerName As String, ByVal venmType As genmFoxHubAPITransactionEventType, ByVal aryParams As Object()) As Object
        Return Send(strHubComputerName, gintHUB_API_PORT, gstrHUB_API_URI, venmType, aryParams)
    End Function

    Public Sub ListenForCompletedQueueItems()
        If mobjEndpoint IsNot Nothing Then Exit Sub
        mobjEndpoint = New CAPIEndpoint With {.Handler = Function(intType, aryParams)
                                                              RaiseEvent QueueItemCompleted(CInt(aryParams(0)))
                                                              Return True
                                                          End Function}
        mobjChannel = Listen(gintAPP_API_PORT, gstrAPP_API_URI, mobjEndpoint)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close(mobjChannel, mobjEndpoint)
        mobjChannel = Nothing
        mobjEndpoint = Nothing
    End Sub
End Class

''' <summary>
''' The hub's end towards the application that queued jobs through the API.
''' </summary>
Public Class CAppAPIClient
    Private ReadOnly mstrAppComputerName As String

    Public Sub New(ByVal strAppComputerName As String)
        mstrAppComputerName = strAppComputerName
    End Sub

    ''' <summary>
    ''' Tells the application that the queue item is done; False when it does not answer.
    ''' </summary>
    Public Function QueueItemCompleted(ByVal intQueueItemID As Integer) As Boolean
        Try
            Return CBool(Send(mstrAppComputerName, gintAPP_API_PORT, gstrAPP_API_URI, 0, New Object() {intQueueItemID}))
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
