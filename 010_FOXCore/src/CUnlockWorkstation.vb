Imports FOXEnum

''' <summary>
''' Hands an unlock request to the suite's credential provider and reads its answer. This system
''' has no such provider, so the request is only recorded on FOXWin32API's workstation stand-in and
''' the answer stays "waiting" until the caller's timeout.
''' </summary>
Public Class CUnlockWorkstation
    Private mobjDiag As FOXDiag.CDiag
    Private mstrUser As String = ""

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
        FOXWin32API.CWorkstationStandIn.RecordAction("UnlockRequest " & mstrUser)
    End Sub

    Public Function ReadResponseString() As genmResponseCodes
        Return genmResponseCodes.genmCSPWaiting
    End Function

    Public Sub ClearUnlockValues()
        mstrUser = ""
    End Sub
End Class
