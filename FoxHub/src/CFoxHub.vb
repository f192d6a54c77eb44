Imports FoxHubAPI
Imports FOXEnum

''' <summary>
''' A hub already running on a computer, as a second start finds it: Init asks it through its API
''' whether it runs, ShowHub brings its window forward.
''' </summary>
Public Class CFoxHub
    Implements IDisposable

    Private ReadOnly mstrHubComputerName As String
    Private mobjAPIClient As FoxHubAPIClient

    Public Sub New(ByVal strHubComputerName As String, ByVal strClientComputerName As String)
        mstrHubComputerName = strHubComputerName
    End Sub

    ''' <summary>
    ''' True when the hub answers that it is running.
    ''' </summary>
    Public Function Init() As Boolean
        Try
            mobjAPIClient = New FoxHubAPIClient
            Dim aryResponse As Object() = CType(mobjAPIClient.SendRequest(mstrHubComputerName, genmFoxHubAPITransactionEventType.CheckHubManagerStatus, Nothing), Object())
            Return aryResponse IsNot Nothing AndAlso aryResponse.Length > 1 AndAlso CBool(aryResponse(1))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Activates the window of the other FoxHub process on this computer.
    ''' </summary>
    Public Sub ShowHub()
        Dim intCurrentID As Integer = Process.GetCurrentProcess().Id
        For Each objProcess As Process In Process.GetProcessesByName("FoxHub")
            If objProcess.Id <> intCurrentID Then
                Try
                    AppActivate(objProcess.Id)
                Catch ex As Exception
                End Try
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjAPIClient IsNot Nothing Then mobjAPIClient.Dispose()
        mobjAPIClient = Nothing
    End Sub

End Class
