' STAND-IN for the licence (activation) server that FOXClientLicense.CLicense talks to; the real
' server and its wire format are not part of this project. It ALWAYS REFUSES: it is reachable and
' answers, but it holds no product key, licence pool, product, version, edition, user, website or
' botflow, so every query and every change fails with the server's "not found" error number.
' Only its clock answers (QueryServerTime).

''' <summary>The requests of CLicense, by action ID (FOXClientLicense.genmLicenseActionID).</summary>
Public Class CLicenseServer

    Public ReadOnly Property IsReachable As Boolean = True

    Public ReadOnly Property Url As String = "LicenseServer stand-in (in process, refuses every request)"

    ''' <summary>
    ''' aryParams holds the request's values followed by slots for the answer; an answer is written
    ''' into those slots. Returns False, with the error, for every request but the server time.
    ''' </summary>
    Public Function Request(ByVal intActionID As Integer, ByVal aryParams() As Object, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        intErrNumber = 0
        strErrDescription = ""
        Select Case intActionID
            Case 114 ' QueryServerTime
                aryParams(0) = Date.Now
                Return True
            Case 101 ' QueryUserInfo
                intErrNumber = 6 : strErrDescription = "User not found."
            Case 107 ' QueryProductInfo
                intErrNumber = 9 : strErrDescription = "Product not found."
            Case 124 ' QueryVersions
                intErrNumber = 26 : strErrDescription = "Version not found."
            Case 126 ' QueryBlacklistedWebsites
                intErrNumber = 27 : strErrDescription = "Blacklisted website not found."
            Case 130, 131 ' QueryEditions_New, QueryEditionInfo_New
                intErrNumber = 25 : strErrDescription = "Edition not found."
            Case 215, 508 ' DeleteBotflow, UpdateBotflow
                intErrNumber = 34 : strErrDescription = "Botflow not found."
            Case Else ' every request about a product key, its pools, websites and botflows
                intErrNumber = 1 : strErrDescription = "Product key not found."
        End Select
        Return False
    End Function

End Class
