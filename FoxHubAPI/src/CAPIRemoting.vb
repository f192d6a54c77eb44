Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters

''' <summary>
''' What a listener publishes: a request is a transaction type as a number and its parameters;
''' the answer is what the listener's handler returns.
''' </summary>
Public NotInheritable Class CAPIEndpoint
    Inherits MarshalByRefObject

    Friend Handler As Func(Of Integer, Object(), Object)

    Public Function Send(ByVal intType As Integer, ByVal aryParams As Object()) As Object
        Return Handler(intType, aryParams)
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

''' <summary>
''' The API's wire: .NET Remoting over TCP on 127.0.0.1. The hub's API listens on 12660, an
''' application waiting for its queue items on 12661.
''' </summary>
Friend Module modAPIRemoting
    Friend Const gintHUB_API_PORT As Integer = 12660
    Friend Const gintAPP_API_PORT As Integer = 12661
    Friend Const gstrHUB_API_URI As String = "FoxHubAPI"
    Friend Const gstrAPP_API_URI As String = "FoxHubApp"

    Private ReadOnly mobjLock As New Object
    Private mblnClientChannel As Boolean

    Friend Function Listen(ByVal intPort As Integer, ByVal strUri As String, ByVal objEndpoint As CAPIEndpoint) As IChannel
        Dim objServer As New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = TypeFilterLevel.Full}
        Dim dicProps As New Hashtable From {{"name", strUri & "_" & intPort}, {"port", intPort}, {"bindTo", "127.0.0.1"}}
        Dim objChannel As New TcpChannel(dicProps, New BinaryClientFormatterSinkProvider(), objServer)
        ChannelServices.RegisterChannel(objChannel, False)
        RemotingServices.Marshal(objEndpoint, strUri)
        Return objChannel
    End Function

    Friend Sub Close(ByVal objChannel As IChannel, ByVal objEndpoint As CAPIEndpoint)
        If objEndpoint IsNot Nothing Then RemotingServices.Disconnect(objEndpoint)
        If objChannel IsNot Nothing Then ChannelServices.UnregisterChannel(objChannel)
    End Sub

    ''' <summary>
    ''' Sends one request to strHost (this machine's name or localhost is 127.0.0.1); throws when nothing answers.
    ''' </summary>
    Friend Function Send(ByVal strHost As String, ByVal intPort As Integer, ByVal strUri As String, ByVal intType As Integer, ByVal aryParams As Object()) As Object
        SyncLock mobjLock
            If Not mblnClientChannel Then
                ChannelServices.RegisterChannel(New TcpClientChannel("FoxHubAPIClient", New BinaryClientFormatterSinkProvider()), False)
                mblnClientChannel = True
            End If
        End SyncLock
        If String.IsNullOrEmpty(strHost) OrElse String.Equals(strHost, "localhost", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(strHost, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then strHost = "127.0.0.1"
        Dim objEndpoint As CAPIEndpoint = CType(Activator.GetObject(GetType(CAPIEndpoint), "tcp://" & strHost & ":" & intPort & "/" & strUri), CAPIEndpoint)
        Return objEndpoint.Send(intType, aryParams)
    End Function
End Module
