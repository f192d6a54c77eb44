' Stand-in of the workstation itself (Windows' session with its lock screen and the suite's
' credential provider that unlocks it), which this machine does not have. Lock, unlock,
' resolution, volume, mute, CD tray, recycle bin and folder shares act on this object only; it
' records each requested action and keeps the state the callers read back. Nothing here touches
' the power, session or devices of the real machine. It holds no user accounts: an unlock request
' of the workstation's own user (the domain and user name the environment gives) with a password
' unlocks it.
Namespace FOXWin32API
    Public Class CWorkstationStandIn

        Private Shared ReadOnly mobjLock As New Object
        Private Shared ReadOnly mlstActions As New List(Of String)
        Private Shared ReadOnly mdicResolutions As New Dictionary(Of String, Size)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly mdicShares As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Shared Property IsLocked As Boolean
        Public Shared Property Volume As Integer = 50
        Public Shared Property IsMuted As Boolean
        Public Shared Property IsCDTrayOpen As Boolean
        ''' <summary>The credential provider takes unlock requests unless the unlock feature is blocked.</summary>
        Public Shared Property CredentialProviderOn As Boolean = True

        ''' <summary>Records one requested action ("LockWorkStation", "SetResolution ...").</summary>
        Public Shared Sub RecordAction(ByVal strAction As String)
            SyncLock mobjLock
                mlstActions.Add(strAction)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The credential provider's unlock request: the workstation's own user with a password unlocks
        ''' it. True when the workstation is unlocked after the request.
        ''' </summary>
        Public Shared Function Unlock(ByVal strDomain As String, ByVal strUser As String, ByVal strPassword As String) As Boolean
            RecordAction("Unlock " & strDomain & "\" & strUser)
            If CredentialProviderOn AndAlso Not String.IsNullOrEmpty(strPassword) AndAlso
                String.Equals(strDomain, Environment.UserDomainName, StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(strUser, Environment.UserName, StringComparison.OrdinalIgnoreCase) Then IsLocked = False
            Return Not IsLocked
        End Function

        Public Shared Function Actions() As List(Of String)
            SyncLock mobjLock
                Return New List(Of String)(mlstActions)
            End SyncLock
        End Function

        Public Shared Sub SetResolution(ByVal strMonitor As String, ByVal intWidth As Integer, ByVal intHeight As Integer)
            SyncLock mobjLock
                mdicResolutions(strMonitor) = New Size(intWidth, intHeight)
            End SyncLock
            RecordAction("SetResolution " & strMonitor & " " & intWidth & "x" & intHeight)
        End Sub

        Public Shared Function GetResolution(ByVal strMonitor As String) As Size
            SyncLock mobjLock
                If mdicResolutions.ContainsKey(strMonitor) Then Return mdicResolutions(strMonitor)
            End SyncLock
            Return Size.Empty
        End Function

        ''' <summary>Adds a share; False when the name is already shared.</summary>
        Public Shared Function AddShare(ByVal strShareName As String, ByVal strPath As String) As Boolean
            SyncLock mobjLock
                If mdicShares.ContainsKey(strShareName) Then Return False
                mdicShares(strShareName) = strPath
            End SyncLock
            RecordAction("CreateShare " & strShareName & " " & strPath)
            Return True
        End Function

        Public Shared Function Shares() As Dictionary(Of String, String)
            SyncLock mobjLock
                Return New Dictionary(Of String, String)(mdicShares, StringComparer.OrdinalIgnoreCase)
            End SyncLock
        End Function
    End Class
End Namespace

