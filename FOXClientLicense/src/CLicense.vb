Imports FOXClientLicense.modLicenseConstants

''' <summary>
''' The client of the licence (activation) server. Each call is sent as its action ID
''' (genmLicenseActionID) with the call's values followed by the holders of its answer; the server
''' fills those holders when it answers, and gives an error number and text when it refuses
''' (genmERROR_SERVER). The server here is the stand-in of stubs/LicenseServer, which refuses
''' everything but its clock.
''' </summary>
Public Class CLicense
    Implements IDisposable

    ''' <summary>
    ''' Every call goes through this one object, and Dispose sets it to Nothing, so calls made after
    ''' Dispose fail.
    ''' </summary>
    Private mobjServer As New LicenseServer.CLicenseServer
    Private mstrRegistrationKey As String = ""

    Public Property Diag As FOXDiag.CDiag
    Public Property FTWin32Helper As FOXWin32.CWin32Helper
    ''' <summary>Milliseconds to wait for an answer.</summary>
    Public Property Timeout As Integer = 30000

    ''' <summary>
    ''' Only stores the key.
    ''' </summary>
    Public Sub Register(ByVal strRegistrationKey As String)
        mstrRegistrationKey = strRegistrationKey
    End Sub

    Public Function IsActivationServerReachable() As Boolean
        Return mobjServer.IsReachable
    End Function

    Public Function GetFullAspUrl() As String
        Return mobjServer.Url
    End Function

    Private Function Send(ByVal venmAction As genmLicenseActionID, ByVal aryParams() As Object, ByRef udtError As ErrorInfo) As Boolean
        ' A fresh ErrorInfo is made on each call, so the number and text of an earlier call never
        ' carry over.
        udtError = New ErrorInfo
        ' The answer holders are elements of aryParams, so callers read answers back from the
        ' array after a success.
        Return mobjServer.Request(venmAction, aryParams, udtError.Number, udtError.Description)
    End Function

    ''' <summary>Sends a call whose error comes back as a number and a text.</summary>
    Private Function Send(ByVal venmAction As genmLicenseActionID, ByVal aryParams() As Object, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        Dim udtError As ErrorInfo
        Send = Send(venmAction, aryParams, udtError)
        intErrNumber = udtError.Number
        strErrDescription = udtError.Description
    End Function

    Public Function QueryLicenseServerDateTime(ByRef udtServerTimeInfo As ServerTimeInfo) As Boolean
        ' Element 0 is the holder for the server's clock. The error goes straight into
        ' udtServerTimeInfo.infoError.
        Dim aryParams() As Object = {Nothing}
        QueryLicenseServerDateTime = Send(genmLicenseActionID.QueryServerTime, aryParams, udtServerTimeInfo.infoError)
        If QueryLicenseServerDateTime Then
            ' The time is split into six fields: 14:05:09 gives Hour 14, Minute 5 and Second 9.
            Dim dteNow As Date = CDate(aryParams(0))
            With udtServerTimeInfo
                .Year = dteNow.Year : .Month = dteNow.Month : .Day = dteNow.Day
                .Hour = dteNow.Hour : .Minute = dteNow.Minute : .Second = dteNow.Second
            End With
        End If
    End Function

    Public Function QueryProductKeyInfo(ByVal strProductKey As String, ByRef objProductKeyInfo As CProductKeyInfo, ByRef lngErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        ' The caller's CProductKeyInfo object is itself the holder and is not read back.
        ' PopulateEditionInfo copies its Edition and EditionInfo only when this returns True.
        Return Send(genmLicenseActionID.QueryInfo, {strProductKey, objProductKeyInfo}, lngErrNumber, strErrDescription)
    End Function

    Public Function QueryLicensePoolInfoByMachine(ByRef udtPoolInfo As LicensePoolInfo, ByVal strDomainName As String, ByVal strMachineName As String, ByVal strProductKey As String, ByVal strLicensePath As String) As Boolean
        Dim udtError As ErrorInfo
        Dim aryParams() As Object = {strDomainName, strMachineName, strProductKey, strLicensePath, udtPoolInfo}
        QueryLicensePoolInfoByMachine = Send(genmLicenseActionID.QueryLicensePoolByMachine, aryParams, udtError)
        ' Element 4 is read back only on success. On a refusal the other fields of udtPoolInfo
        ' keep what the caller passed, and only infoError changes.
        If QueryLicensePoolInfoByMachine Then udtPoolInfo = CType(aryParams(4), LicensePoolInfo) Else udtPoolInfo.infoError = udtError
    End Function

    ''' <summary>Every pool of the key. On a refusal the error is in element 0.</summary>
    Public Function QueryProductKeyLicensePoolInfo(ByRef aryPoolInfos() As LicensePoolInfo, ByVal strProductKey As String) As Boolean
        Dim udtError As ErrorInfo
        Dim aryParams() As Object = {strProductKey, aryPoolInfos}
        QueryProductKeyLicensePoolInfo = Send(genmLicenseActionID.QueryLicensePool, aryParams, udtError)
        If QueryProductKeyLicensePoolInfo Then
            aryPoolInfos = CType(aryParams(1), LicensePoolInfo())
        Else
            ' On a refusal the caller's array is replaced by a single element that carries the
            ' error, whatever length it had.
            ReDim aryPoolInfos(0)
            aryPoolInfos(0).infoError = udtError
        End If
    End Function

    Public Function UpdateLicense(ByRef udtError As ErrorInfo, ByVal strProductKey As String, ByVal strDomainName As String, ByVal strMachineName As String, ByVal intLicenseCount As Integer, ByVal strLicensePath As String, ByVal blnEnterpriseLicMode As Boolean, ByVal blnActivated As Boolean) As Boolean
        ' This call has no answer holder, only the values sent and the error.
        Return Send(genmLicenseActionID.UpdateLicense, {strProductKey, strDomainName, strMachineName, intLicenseCount, strLicensePath, blnEnterpriseLicMode, blnActivated}, udtError)
    End Function

    Public Function SetLastContactDate(ByVal strProductKey As String, ByVal intMonth As Integer, ByVal intDay As Integer, ByVal intYear As Integer, ByRef udtError As ErrorInfo) As Boolean
        ' The contact date travels as separate month, day and year integers, in that order after
        ' the key.
        Return Send(genmLicenseActionID.SetLastContactDate, {strProductKey, intMonth, intDay, intYear}, udtError)
    End Function

    Public Function SetFTSuiteVersion(ByVal strProductKey As String, ByVal intMajor As Integer, ByVal intMinor As Integer, ByVal intRevision As Integer, ByRef udtError As ErrorInfo) As Boolean
        Return Send(genmLicenseActionID.SetFTSuiteVersion, {strProductKey, intMajor, intMinor, intRevision}, udtError)
    End Function

    Public Function QueryProductInfo(ByVal intProductID As Integer, ByRef udtProductInfo As ProductInfo, ByRef lngErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        Dim aryParams() As Object = {intProductID, udtProductInfo}
        ' CheckProductVersionUpdate calls this with product ID 2 and reads CurVer* and
        ' UnsupportedVer* from the result. On a refusal, udtProductInfo keeps what the caller
        ' passed.
        QueryProductInfo = Send(genmLicenseActionID.QueryProductInfo, aryParams, lngErrNumber, strErrDescription)
        If QueryProductInfo Then udtProductInfo = CType(aryParams(1), ProductInfo)
    End Function

    ''' <summary>The product's versions; blnAllVersions also lists the unofficial ones.</summary>
    Public Function QueryVersions(ByVal intProductID As Integer, ByVal blnAllVersions As Boolean, ByRef objVersionInfos As CVersionInfos, ByRef lngMaxPossibleVersionInfos As Integer, ByRef strErrDescription As String) As Boolean
        ' The error number stays local, so only the text reaches the caller.
        Dim intErrNumber As Integer
        ' A collection is created when Nothing is passed, so the server has a holder and Count can
        ' be read below.
        If objVersionInfos Is Nothing Then objVersionInfos = New CVersionInfos
        QueryVersions = Send(genmLicenseActionID.QueryVersions, {intProductID, blnAllVersions, objVersionInfos}, intErrNumber, strErrDescription)
        ' This is set from Count whether or not the call succeeded. A new empty collection gives
        ' 0.
        lngMaxPossibleVersionInfos = objVersionInfos.Count
    End Function

    Public Function QueryUserInfo(ByRef udtUserInfo As UserInfo, ByVal strUserName As String) As Boolean
        Dim udtError As ErrorInfo
        Dim aryParams() As Object = {strUserName, udtUserInfo}
        QueryUserInfo = Send(genmLicenseActionID.QueryUserInfo, aryParams, udtError)
        ' Same read-back rule as QueryLicensePoolInfoByMachine: element 1 on success, otherwise
        ' only infoError is set.
        If QueryUserInfo Then udtUserInfo = CType(aryParams(1), UserInfo) Else udtUserInfo.infoError = udtError
    End Function

    Public Function QueryWebsites(ByVal strProductKey As String, ByRef aryWebsites() As WebsiteInfo, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        Dim aryParams() As Object = {strProductKey, aryWebsites}
        QueryWebsites = Send(genmLicenseActionID.QueryWebsites, aryParams, intErrNumber, strErrDescription)
        ' On a refusal, the caller's array is left as it was.
        If QueryWebsites Then aryWebsites = CType(aryParams(1), WebsiteInfo())
    End Function

    Public Function QueryBlacklistedWebsites(ByVal intProductID As Integer, ByRef objWebsites As CBlacklistedWebsiteInfos, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        ' The collection is the holder and is filled in place, so none is read back from the
        ' array.
        If objWebsites Is Nothing Then objWebsites = New CBlacklistedWebsiteInfos
        Return Send(genmLicenseActionID.QueryBlacklistedWebsites, {intProductID, objWebsites}, intErrNumber, strErrDescription)
    End Function

    Public ReadOnly Property Editions As CEditions
        Get
            ' Each read sends a new request and builds a new collection. The success flag and
            ' error are not passed on, so this property cannot tell the caller why a list is
            ' empty.
            Dim objEditions As New CEditions
            Send(genmLicenseActionID.QueryEditions_New, {objEditions}, New ErrorInfo)
            Return objEditions
        End Get
    End Property

    ''' <summary>Fills the edition whose EditionID and ProductID are set.</summary>
    Public Function QueryEditionInfo_New(ByRef objEdition As CEdition, ByRef lngErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        ' The edition object is the holder. Its EditionID and ProductID are sent inside it and the
        ' rest comes back in place.
        Return Send(genmLicenseActionID.QueryEditionInfo_New, {objEdition}, lngErrNumber, strErrDescription)
    End Function

    Public Function QueryBotflows(ByVal strProductKey As String, ByRef aryBotflows() As BotflowInfo, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        Dim aryParams() As Object = {strProductKey, aryBotflows}
        QueryBotflows = Send(genmLicenseActionID.QueryBotflows, aryParams, intErrNumber, strErrDescription)
        ' The array is read from element 1 only on success.
        If QueryBotflows Then aryBotflows = CType(aryParams(1), BotflowInfo())
    End Function

    Public Function QueryBotflowByNames(ByVal strProductKey As String, ByVal strBotflowFileName As String, ByVal strMachineName As String, ByVal strDomainName As String, ByRef aryBotflows() As BotflowInfo, ByRef intErrNumber As Integer, ByRef strErrDescription As String) As Boolean
        Dim aryParams() As Object = {strProductKey, strBotflowFileName, strMachineName, strDomainName, aryBotflows}
        QueryBotflowByNames = Send(genmLicenseActionID.QueryBotflowByNames, aryParams, intErrNumber, strErrDescription)
        ' The answer holder is element 4, after the four values sent.
        If QueryBotflowByNames Then aryBotflows = CType(aryParams(4), BotflowInfo())
    End Function

    Public Function AddBotflow(ByVal strProductKey As String, ByVal strSignature As String, ByVal strBotflowFileName As String, ByVal strDateLastChanged As String, ByVal strDomainName As String, ByVal strMachineName As String, Optional ByRef intErrNumber As Integer = 0, Optional ByRef strErrDescription As String = "") As Boolean
        ' The error arguments are optional ByRef, so callers that only need the success flag can
        ' leave them out.
        Return Send(genmLicenseActionID.AddBotflow, {strProductKey, strSignature, strBotflowFileName, strDateLastChanged, strDomainName, strMachineName}, intErrNumber, strErrDescription)
    End Function

    Public Function UpdateBotflow(ByVal intBotflowID As Integer, ByVal strBotflowFileName As String, ByVal dteDateLastChanged As Date, ByVal strSignature As String, ByVal strMachineName As String, ByVal strDomainName As String, ByVal intProductKeyID As Integer, Optional ByRef intErrNumber As Integer = 0, Optional ByRef strErrDescription As String = "") As Boolean
        Return Send(genmLicenseActionID.UpdateBotflow, {intBotflowID, strBotflowFileName, dteDateLastChanged, strSignature, strMachineName, strDomainName, intProductKeyID}, intErrNumber, strErrDescription)
    End Function

    Public Function DeleteBotflow(ByVal intBotflowID As Integer, Optional ByRef intErrNumber As Integer = 0, Optional ByRef strErrDescription As String = "") As Boolean
        ' Only the ID is sent, and success is reported only through the return value and the
        ' optional error.
        Return Send(genmLicenseActionID.DeleteBotflow, {intBotflowID}, intErrNumber, strErrDescription)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After this, Send has no server to call, so the object must not be used again.
        mobjServer = Nothing
        Diag = Nothing
        FTWin32Helper = Nothing
    End Sub

End Class
