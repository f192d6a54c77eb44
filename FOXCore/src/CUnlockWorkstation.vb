Imports FOXEnum

''' <summary>
''' Hands an unlock request to the suite's credential provider, here the workstation stand-in
''' (FOXWin32API.CWorkstationStandIn), and reads its answer: success once it has unlocked the
''' workstation, else "waiting" until the caller's timeout.
''' </summary>
Public Class CUnlockWorkstation
    Private mobjDiag As FOXDiag.CDiag
    Private mstrUser As String = ""
    Private mvenmResponse As genmResponseCodes = genmResponseCodes.genmCSPWaiting

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Sub UnlockWorkstation(ByVal strDomain As String, ByVal strUsername As String, ByVal strPassword As String,
                                 ByVal intSession As Integer, ByVal intTimeoutMilliseconds As Integer)
        mstrUser = strDomain & "\" & strUsername
        If FOXWin32API.CWorkstationStandIn.Unlock(strDomain, strUsername, strPassword) Then mvenmResponse = genmResponseCodes.genmCSPSuccess
    End Sub

    Public Function ReadResponseString() As genmResponseCodes
        Return mvenmResponse
    End Function

    Public Sub ClearUnlockValues()
        mstrUser = ""
        mvenmResponse = genmResponseCodes.genmCSPWaiting
    End Sub
End Class
