' Decides at startup whether a product key is licensed and activated for bot flows on this
' machine, and whether the running software version may be used under the key. It writes
' user-facing problems into a ByRef splash-screen message and marks the startup step as failed.
' IsActivatedBotflowLicensing is the entry path: it queries the activation server for the key and
' falls back to VerifyLicense_NoInternet when the server or the query fails. When the key carries
' bot-flow licenses, it calls IsBotflowActivated with the already-filled key info so the query is
' not repeated. IsBotflowActivated then looks up the license pool for this domain and machine and
' returns its ID, while IsSoftwareVersionAllowed compares the current version with the last
' version the key allows. The methods share the activation client mobjLicenseActivation, the
' mobjDiag tracer and member fields such as mblnBotflowLicense, and each traps errors with an On
' Error handler that traces and resumes at the next statement.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXWin32.modWin32
Imports System.Reflection

Partial Public Class CLicenseActivationHelper
    Implements IDisposable

    ''' <summary>
    ''' Returns the ID of the license pool matched to this domain and machine, or 0 when the server
    ''' is unreachable, the key query fails, the key is disabled or not activated, or no pool is
    ''' returned. blnBotflowActivated is True only when a pool is found and its BotflowActivated
    ''' flag is set. Passing objProductKeyInfo from an earlier QueryProductKeyInfo skips the server
    ''' query; failures append to strSplashScreenMessage and set venmStartupStep to ErrorOccured.
    ''' </summary>
    Public Function IsBotflowActivated(strProductkey As String,
                                       strLicensePath As String,
                                       strDomainName As String,
                                       strMachineName As String,
                                       ByRef blnBotflowActivated As Boolean,
                                       Optional objProductKeyInfo As CProductKeyInfo = Nothing,
                                       Optional ByRef strSplashScreenMessage As String = "",
                                       Optional ByRef venmStartupStep As menmStartupStep = Nothing) As Integer

        Dim blnReturnValue As Boolean = False
        Dim udtLicPoolInfo As New LicensePoolInfo
        Dim objQueryProductKey As CProductKeyInfo = Nothing
        Dim strErrDesc As String = String.Empty
        Dim lngErrNum As Integer = 0
        Dim blnActivated As Boolean = False
        Dim blnDisabled As Boolean = False
        ' Stays 0 unless QueryLicensePoolInfoByMachine succeeds; it is the only value copied into
        ' the result at ExitFunction.
        Dim lngReturnValue As Integer = 0
        Dim enmLicPoolError As genmLicensePoolError = Nothing

        ' A runtime error jumps to ErrHandler, which traces, prints and resumes at the statement
        ' after the failing one, so a fault mid-check does not abort startup and execution still
        ' runs on to ExitFunction.
        On Error GoTo ErrHandler
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)

        IsBotflowActivated = 0
        ' Reset first so every early GoTo ExitFunction reports bot flows as not activated.
        blnBotflowActivated = False

        ' With no reachable server nothing is checked or appended: the function returns 0 with
        ' blnBotflowActivated False and the splash message and startup step untouched.
        If mobjLicenseActivation.IsActivationServerReachable() = True Then

            'If Query was already run, skip the query
            objQueryProductKey = objProductKeyInfo
            ' A Nothing argument means no earlier query was run, so a fresh CProductKeyInfo is
            ' filled from the server; otherwise the caller's object is used as it stands.
            If objQueryProductKey Is Nothing Then
                objQueryProductKey = New CProductKeyInfo

                ' On success the filled object is stored in the ProductKeyInfo property before its
                ' Activated and Disabled flags are read.
                If mobjLicenseActivation.QueryProductKeyInfo(strProductkey, objQueryProductKey, lngErrNum, strErrDesc) = True Then
                    'CProductKeyInfo object is populated now
                    ProductKeyInfo = objQueryProductKey
                    With objQueryProductKey
                        blnActivated = .Activated
                        blnDisabled = .Disabled
                    End With
                Else
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryProductKeyInfo() -> Returned FALSE -> Error = " & lngErrNum & "; Err Desc: " & strErrDesc, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                    ' Error 1 is the invalid-key case; any other query error takes the else
                    ' branch, which appends the same invalid-key text, so both end the check with
                    ' a result of 0.
                    If lngErrNum = 1 Then
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key is INVALID -> Exit and Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        AppendMsg(strSplashScreenMessage, "The Product Key, " & strProductkey & ", is invalid." & vbCrLf & vbCrLf & "For technical support, please contact Vendor Support at help@vendor.example or 1-800-555-0100.")
                        venmStartupStep = menmStartupStep.ErrorOccured
                        GoTo ExitFunction
                    Else
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ErrInfo NOT 1000, any other Error -> Exit and Return " & blnReturnValue, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        AppendMsg(strSplashScreenMessage, "The Product Key, " & strProductkey & ", is invalid." & vbCrLf & vbCrLf & "For technical support, please contact Vendor Support at help@vendor.example or 1-800-555-0100.")
                        venmStartupStep = menmStartupStep.ErrorOccured
                        GoTo ExitFunction
                    End If
                End If
            Else
                ' The caller's key info is also published through ProductKeyInfo, so that property
                ' reflects whichever object was checked.
                ProductKeyInfo = objQueryProductKey
                With objQueryProductKey
                    blnActivated = .Activated
                    blnDisabled = .Disabled
                End With
            End If

            ' Disabled takes precedence: a key that is both disabled and activated gets the
            ' disabled message below, and only an enabled, activated key reaches the pool lookup.
            If blnDisabled = False AndAlso blnActivated = True Then
                ' Reset before the lookup fills it, so its infoError fields reflect only this
                ' call.
                udtLicPoolInfo = Nothing
                'Val if active License pool with matched machine name exists.
                If mobjLicenseActivation.QueryLicensePoolInfoByMachine(udtLicPoolInfo, strDomainName, strMachineName, strProductkey, strLicensePath) = False Then
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to QueryLicensePoolInfoByMachine() -> Returned FALSE -> Error: " & udtLicPoolInfo.infoError.Number & "; Err Desc: '" & udtLicPoolInfo.infoError.Description & "'", 0, 0, False, genmTraceLineColor.None, True, False, -1)

                    ' Error 1000 ends the check with only a trace: no message is appended, the
                    ' startup step is untouched and the result stays 0.
                    If udtLicPoolInfo.infoError.Number = 1000 Then
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return TRUE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                    ElseIf udtLicPoolInfo.infoError.Number = 20 Then
                        ' Error 20 means no pool was found for this machine;
                        ' CheckMissingLicPoolProperty is then asked for the reason, and its answer
                        ' picks the message.
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error 20: License Pool NOT Found", 0, 0, False, genmTraceLineColor.None, True, False, -1)

                        '******************************************************************************************************************************************************
                        '**  SERVER AVAIL -> PROD KEY ACTIV/DISABLED VERIFIED  -> ACTIVATION SVR COMM OK  -> PROD KEY Verified  ->
                        '**    LIC POOL (Cnxted SERVER, LicDir Path or Reg Key) NOT Found  ->  PartialActiv AVAIL? Either LicPool.intFeatures or Deploy LicPool
                        '**          ->>  Either / Or   #1)  Key Never ACTIVATED  ->  #2)  Err: '88888'  (LicPool Does NOT Exist on Act Svr)
                        '******************************************************************************************************************************************************

                        '**  PRODUCT KEY ACTIVATION VERIFICATION
                        blnReturnValue = False

                        '**  ITEM #1:  Was the Product Key EVER Activated?  Licensing HAS BEEN Configured as Expected?  (YES = Continue)
                        enmLicPoolError = CheckMissingLicPoolProperty(strProductkey, strDomainName, strMachineName, strLicensePath)
                        ' Each listed failure appends text that includes the enum member's numeric
                        ' value, sets ErrorOccured and exits with 0. NoError exits with 0 and no
                        ' message, and any other value shows the pool lookup's error number and
                        ' the license path.
                        Select Case enmLicPoolError
                            Case genmLicensePoolError.LicensingNotConfigured
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & genmLicensePoolError.LicensingNotConfigured & " -> Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbCrLf & vbCrLf & "Activation Error: " & genmLicensePoolError.LicensingNotConfigured & vbCrLf & vbCrLf & "Please reactivate your Foxtrot licenses.")
                                venmStartupStep = menmStartupStep.ErrorOccured
                                GoTo ExitFunction

                            Case genmLicensePoolError.LicensePoolIdentical
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & genmLicensePoolError.LicensePoolIdentical & " -> Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbCrLf & vbCrLf & "Activation Error: " & genmLicensePoolError.LicensePoolIdentical & vbCrLf & vbCrLf & "Please reactivate your Foxtrot licenses.")
                                venmStartupStep = menmStartupStep.ErrorOccured
                                GoTo ExitFunction

                            Case genmLicensePoolError.LicensePathIncorrect
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & genmLicensePoolError.LicensePathIncorrect & " -> Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                AppendMsg(strSplashScreenMessage, "The license path is configured incorrectly." & vbCrLf & vbCrLf & "Activation Error: " & genmLicensePoolError.LicensePathIncorrect & vbCrLf & vbCrLf & "Please verify the license path in the 'Configure' view of the Foxtrot Administrator.")
                                venmStartupStep = menmStartupStep.ErrorOccured
                                GoTo ExitFunction

                            ' NoError means a matching pool does exist, so no message is shown and
                            ' the startup step is left alone, yet the result is still 0 and
                            ' blnBotflowActivated stays False.
                            Case genmLicensePoolError.NoError
                                'KEY WAS EVER ACTIVATED:  ITEM #2:  Dirt/Orphaned License Pool Files!
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryLicensePoolInfoByMachine() returned Error -> But CheckMissingLicPoolProperty() returned a MATCHING License Pool -> Return TRUE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                GoTo ExitFunction

                            Case Else
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Could NOT verify License Error -> Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                AppendMsg(strSplashScreenMessage, "Warning:  Invalid License." & vbCrLf & "Error:  " & udtLicPoolInfo.infoError.Number & vbCrLf & vbCrLf & "Please reactivate your licenses by running the Foxtrot Administrator on the server." & vbCrLf & vbCrLf & "License Path:  " & strLicensePath)
                                venmStartupStep = menmStartupStep.ErrorOccured
                                GoTo ExitFunction
                        End Select
                    Else
                        ' Any pool error other than 1000 and 20 shows its number, description and
                        ' the license path.
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        AppendMsg(strSplashScreenMessage, "License Error:  " & udtLicPoolInfo.infoError.Number & vbCrLf & "Details:  " & udtLicPoolInfo.infoError.Description & vbCrLf & "License Path:  " & strLicensePath & vbCrLf & vbCrLf & "For technical support, please contact Vendor Support at help@vendor.example or 1-800-555-0100.")
                        venmStartupStep = menmStartupStep.ErrorOccured
                    End If
                Else
                    ' A successful lookup is the only path that yields a non-zero result, and the
                    ' pool ID is returned whether or not bot flows are activated on that pool.
                    lngReturnValue = udtLicPoolInfo.ID
                    ' Example: a pool with ID 7 and BotflowActivated False returns 7, leaves
                    ' blnBotflowActivated False and adds the activation-required warning.
                    If udtLicPoolInfo.BotflowActivated = True Then
                        blnBotflowActivated = True
                    Else
                        AppendMsg(strSplashScreenMessage, "Warning: Activation required." & vbCrLf & vbCrLf & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbCrLf & vbCrLf & "License Path:  " & strLicensePath)
                        venmStartupStep = menmStartupStep.ErrorOccured
                    End If
                End If
            ElseIf blnDisabled = True Then
                ' Reached for any disabled key, whether activated or not.
                AppendMsg(strSplashScreenMessage, "Your Product Key, " & strProductkey & ", has been disabled." & vbCrLf & vbCrLf & "For technical support, please contact Vendor Support at help@vendor.example or 1-800-555-0100.")
                venmStartupStep = menmStartupStep.ErrorOccured
            ElseIf blnActivated = False Then
                ' Reached only for an enabled key that was never activated.
                AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbCrLf & vbCrLf & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbCrLf & vbCrLf & "License Path:  " & strLicensePath)
                venmStartupStep = menmStartupStep.ErrorOccured
            End If
        End If

' Every path, including the early GoTo exits, ends here; errors are ignored from here so the
' result is always set and the exit trace is written.
ExitFunction:
        On Error Resume Next
        IsBotflowActivated = lngReturnValue
        IsBotflowActivated = lngReturnValue
        ' Only the local references are cleared; the key info object stays reachable through the
        ' caller and the ProductKeyInfo property.
        objQueryProductKey = Nothing
        udtLicPoolInfo = Nothing
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)
        Exit Function

' Resume Next returns to the statement after the failing one, so execution continues inside
' whichever branch was running and still reaches ExitFunction.
ErrHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErr, strErr, 0, genmTraceLineColor.Faulted, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErr, strErr)
        Resume Next

    End Function

    'Refer to:  '07.05' document in Confluence to finalize Logic FLowchart
    Private Function IsActivatedBotflowLicensing(strProductkey As String, ByRef objProductKeyInfo As CProductKeyInfo, ByRef objPPLicHelper As CProtPlusLicenseHelper, strLicensePath As String, strDomainName As String, strMachineName As String, ByRef strSplashScreenMessage As String, ByRef venmStartupStep As menmStartupStep, strLocalLicensePath As String) As Boolean

        ' Returns True only when IsBotflowActivated reports bot flows activated for this machine's
        ' pool; every other path returns False. It also sets mblnBotflowLicense, except when a
        ' queried key has no bot-flow licenses, where the field keeps its earlier value.
        Dim strErrorDesc As String = String.Empty
        Dim lngErrNumber As Integer = 0
        ' Holds VerifyLicense_NoInternet's result, read as "license is invalid": True clears
        ' mblnBotflowLicense and False sets it.
        Dim blnLicenseIsInvalid As Boolean = False
        ' Filled only through the ByRef argument of IsBotflowActivated, so it stays False on every
        ' path that does not make that call.
        Dim blnBotflowIsActivated As Boolean = False

        On Error GoTo ErrHandler
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)

        IsActivatedBotflowLicensing = False

        ' Created when missing so the query below can fill it and the caller receives the filled
        ' object through the ByRef parameter.
        If objProductKeyInfo Is Nothing Then
            objProductKeyInfo = New CProductKeyInfo
        End If

        ' When the server is reachable, the key is queried here even if the caller already holds
        ' key info, unlike IsBotflowActivated, which can reuse it.
        If mobjLicenseActivation.IsActivationServerReachable() = True Then

            If mobjLicenseActivation.QueryProductKeyInfo(strProductkey, objProductKeyInfo, lngErrNumber, strErrorDesc) = False Then
                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryProductKeyInfo() -> Returned FALSE -> Error = " & lngErrNumber & "; Err Desc: " & strErrorDesc, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                ' An invalid key ends the check with a message and ErrorOccured, and this path
                ' sets mblnBotflowLicense to True. Any other query error is handled like an
                ' offline start: the local license path is checked through
                ' VerifyLicense_NoInternet, which can add to the splash message and startup step.
                If lngErrNumber = 1 Then
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key is INVALID -> Exit and Return FALSE", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                    AppendMsg(strSplashScreenMessage, "The Product Key, " & objPPLicHelper.ProductKey & ", is invalid." & vbCrLf & vbCrLf & "For technical support, please contact Vendor Support at help@vendor.example or 1-800-555-0100.")
                    venmStartupStep = menmStartupStep.ErrorOccured
                    mblnBotflowLicense = True
                Else
                    'If Program Start Check, LP is Temp, Fs is T/F
                    blnLicenseIsInvalid = VerifyLicense_NoInternet(objPPLicHelper, strLocalLicensePath, strDomainName, strMachineName, strSplashScreenMessage, venmStartupStep)
                    ' This block runs only with tracing on. It probes the server clock to record
                    ' whether the activation server still answers, and first sets Timeout to 10000
                    ' on the shared activation client.
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                        Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "VerifyLicense_NoInternet() -> Exit and Return " & blnLicenseIsInvalid, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        With mobjLicenseActivation
                            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before Diagnostic call to QueryLicenseServerDateTime()", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                            .Timeout = 10000
                            Dim udtServerTimeInfo As ServerTimeInfo
                            ' Reset so the trace shows only what this query wrote.
                            udtServerTimeInfo = Nothing
                            If .QueryLicenseServerDateTime(udtServerTimeInfo) = True Then
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(),
                                    "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() SUCCEEDED! -> Date = " &
                                    udtServerTimeInfo.Month & "/" & udtServerTimeInfo.Day & "/" & udtServerTimeInfo.Year &
                                    " -> Time = " & udtServerTimeInfo.Hour & ":" & udtServerTimeInfo.Minute & ":" & udtServerTimeInfo.Second, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                            Else
                                Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() FAILED! -> Error=" & udtServerTimeInfo.infoError.Number & ": '" & udtServerTimeInfo.infoError.Description & "'", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                            End If
                        End With
                    End If

                    ' Here only VerifyLicense_NoInternet's verdict sets mblnBotflowLicense; the
                    ' function still returns False because IsBotflowActivated is not called on
                    ' this path.
                    If blnLicenseIsInvalid = True Then
                        mblnBotflowLicense = False
                    Else
                        '**  IsActivatedBotflowLicensing() -> E/C [FALSE]
                        '**  ->> Item #5: VerifyLicense_NoInternet() -> E/C [FALSE]
                        '**  ->>  Item #6:  IsBotflowActivated() -> E/C [FALSE]
                        mblnBotflowLicense = True
                    End If
                End If
            Else
                'Else check is the Product Key info is Botflow activated.
                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryProductKeyInfo() was successful! ", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                ' After a good query the key info supplies the bot-flow limits, which are stored
                ' in member fields for other code in the class.
                With objProductKeyInfo
                    ' If the cooldown feature value cannot be converted by CInt, the handler
                    ' resumes after this line and the field keeps its earlier value.
                    mintBotflowCooldownDays = CInt(.Edition.Features.Feature(genmFeatureID.BotflowCooldown).Value)
                    mintTotalBotflowLicenses = .Botflows
                    mblnBotflowSiteLicense = .BotflowSiteLicense

                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(
                        MethodBase.GetCurrentMethod(),
                        "mintTotalBotflowLicenses -> " & mintTotalBotflowLicenses & " mblnBotflowSiteLicense -> " & mblnBotflowSiteLicense, 0, 0, False, genmTraceLineColor.None, True, False, -1)

                    ' Licensed when at least one bot flow is counted or a site license is held.
                    ' For example, Botflows = 0 with a site license still passes, while 0 with no
                    ' site license skips the pool check, leaves mblnBotflowLicense unchanged and
                    ' returns False.
                    If mintTotalBotflowLicenses > 0 OrElse mblnBotflowSiteLicense = True Then
                        mblnBotflowLicense = True
                        'Will also set blnBotflowActivated

                        '**  IsActivatedBotflowLicensing() -> E/C [TRUE]  ->>  Item #4: IsBotflowActivated (BOTFLOWS LICENSED)
                        '**    ->>  E/C [FALSE]  ->> Item #6: IsBotflowActivated = FALSE (NOT BOTFLOWS LICENSED) 
                        Dim lngBotflowLicPoolId As Integer = 0
                        ' objProductKeyInfo is passed so IsBotflowActivated skips its own key
                        ' query. The splash message and startup step are shared ByRef, so its
                        ' messages add to this method's.
                        lngBotflowLicPoolId = IsBotflowActivated(strProductkey, strLicensePath, strDomainName, strMachineName, blnBotflowIsActivated, objProductKeyInfo, strSplashScreenMessage, venmStartupStep)

                        ' Both branches only trace the same text; the pool ID is not kept beyond
                        ' this block.
                        If lngBotflowLicPoolId > 0 Then
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call to IsBotflowActivated Returned LicensePoolId " & lngBotflowLicPoolId.ToString & "'! mblnBotflowLicense -> " & mblnBotflowLicense.ToString & " blnBotflowIsActivated -> " & blnBotflowIsActivated.ToString, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        Else
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call to IsBotflowActivated Returned LicensePoolId " & lngBotflowLicPoolId.ToString & "'! mblnBotflowLicense -> " & mblnBotflowLicense.ToString & " blnBotflowIsActivated -> " & blnBotflowIsActivated.ToString, 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        End If

                    End If
                End With
            End If
        Else
            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsActivationServerReachable() -> Returned FALSE. No Internet Connection OR Activation Server URL is NOT available.", 0, 0, False, genmTraceLineColor.None, True, False, -1)

            '**  ->> Item #5:  License_NoInternet() -> E/C  [FALSE]
            '**    ->>  E/C [FALSE]  ->> Item #6:  ISBotflowActivated()
            blnLicenseIsInvalid = VerifyLicense_NoInternet(objPPLicHelper, strLocalLicensePath, strDomainName, strMachineName, strSplashScreenMessage, venmStartupStep)
            ' Offline, only the local check decides mblnBotflowLicense, and the function returns
            ' False because no pool check can run.
            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "VerifyLicense_NoInternet() -> Returned " & blnLicenseIsInvalid, 0, 0, False, genmTraceLineColor.None, True, False, -1)

            If blnLicenseIsInvalid = True Then
                mblnBotflowLicense = False
            Else
                mblnBotflowLicense = True
            End If
        End If

        ' From here errors are ignored so the result and the final traces are always written.
        On Error Resume Next
        IsActivatedBotflowLicensing = blnBotflowIsActivated
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsActivatedBotflowLicensing() -> Returned " & blnBotflowIsActivated, 0, 0, False, genmTraceLineColor.None, True, False, -1)
            Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "mblnBotflowLicense() -> Returned " & mblnBotflowLicense, 0, 0, False, genmTraceLineColor.None, True, False, -1)
            Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)
        End If
        Exit Function

' Resume Next continues after the failing statement, so later steps and the result assignment
' still run after a fault.
ErrHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErr, strErr, 0, genmTraceLineColor.Faulted, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErr, strErr)
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True, with VersionChkQuerySuccessful_VersionAllowed, when the current version is not
    ''' blacklisted and the key's SoftwareUpdates feature is either Unlimited or allows a release no
    ''' newer than the last allowed one. On refusal, objLastAllowedOfficialVersionInfo receives the
    ''' last official allowed version. That does not happen when the key info is Nothing or the
    ''' feature value matches none of the listed cases.
    ''' </summary>
    Private Function IsSoftwareVersionAllowed(ByRef objProductKeyInfo As CProductKeyInfo,
                                              ByRef objCurrentVersionInfo As CVersionInfo,
                                              ByRef objLastAllowedOfficialVersionInfo As CVersionInfo,
                                              ByRef venmIsSoftwareVersionAllowed_Results As genmIsSoftwareVersionAllowed_Result) As Boolean

        ' Local comparison target, kept apart from the ByRef out parameter, which only receives
        ' the version reported back on refusal.
        Dim udtLastAllowedVersionInfo As CVersionInfo = Nothing

        On Error GoTo ErrHandler
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)

        ' The defaults mean "not allowed", so any early or unmatched path, such as Nothing key
        ' info or an unlisted feature value, reports refusal.
        IsSoftwareVersionAllowed = False
        venmIsSoftwareVersionAllowed_Results = genmIsSoftwareVersionAllowed_Result.VersionNotAllowed

        ' Nothing key info leaves the defaults in place and the version out parameters untouched.
        If objProductKeyInfo Is Nothing Then

        ElseIf GetCurrentVersionInfo(objProductKeyInfo, objCurrentVersionInfo) = True Then

            ' A blacklisted version is refused regardless of the key's update rights, but the
            ' result code records that the check itself succeeded.
            If objCurrentVersionInfo.Blacklisted = True Then
                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "This Version of Foxtrot Suite (v" & objCurrentVersionInfo.MajorVersion & "." & objCurrentVersionInfo.MinorVersion & "." & objCurrentVersionInfo.RevisionVersion & ") is BLACKLISTED -> Return False", 0, 0, False, genmTraceLineColor.None, True, False, -1)

                'Set objLastAllowedOfficialVersionInfo to the last official version that is allowed
                GetLastSoftwareVersionAllowed(False, objProductKeyInfo, objLastAllowedOfficialVersionInfo)
                venmIsSoftwareVersionAllowed_Results = genmIsSoftwareVersionAllowed_Result.VersionChkQuerySuccessful_VersionNotAllowed

            Else
                ' The SoftwareUpdates feature value decides how far updates reach; values other
                ' than the three listed leave the refusal defaults in place.
                Select Case CType(objProductKeyInfo.Edition.Features(genmFeatureID.SoftwareUpdates).Value, genmFeatureLimit)

                    Case genmFeatureLimit.Limited, genmFeatureLimit.Unlimited_NoDownload
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call to GetLastSoftwareVersionAllowed() the ProductKeyInfo.Edition.Features(SoftwareUpdates) -> Limited or None", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        ' This call passes True and fills the local comparison target; the calls
                        ' passing False fill the out parameter for the caller.
                        If GetLastSoftwareVersionAllowed(True, objProductKeyInfo, udtLastAllowedVersionInfo) = True Then
                            ' The comparison is by release date and inclusive, so a current build
                            ' released on the same date as the last allowed version passes.
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call to GetLastSoftwareVersionAllowed() = True", 0, 0, False, genmTraceLineColor.None, True, False, -1)

                            'ReleaseDate is used to determine if the software version is allowed.
                            If objCurrentVersionInfo.ReleaseDate <= udtLastAllowedVersionInfo.ReleaseDate Then
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CurrentVersionInfo.ReleaseDate -> [" & objCurrentVersionInfo.ReleaseDate.ToString() & "] is LESSTHAN or EQUAL To LastAllowedVersionInfo.ReleaseDate -> [" & udtLastAllowedVersionInfo.ReleaseDate.ToString() & "]", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                venmIsSoftwareVersionAllowed_Results = genmIsSoftwareVersionAllowed_Result.VersionChkQuerySuccessful_VersionAllowed
                                IsSoftwareVersionAllowed = True
                            Else
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The Software Version for THIS INSTANCE of the Foxtrot Suite is NOT allowed for the Product Key!", 0, 0, False, genmTraceLineColor.Faulted, True, False, -1)
                                    Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CurrentVersionInfo.ReleaseDate -> [" & objCurrentVersionInfo.ReleaseDate.ToString() & "] is GREATER THAN LastAllowedVersionInfo.ReleaseDate -> [" & udtLastAllowedVersionInfo.ReleaseDate.ToString() & "]", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                                End If
                                ' Too new for the key: the result stays False, the code stays
                                ' VersionNotAllowed, and the caller gets the last official allowed
                                ' version.
                                GetLastSoftwareVersionAllowed(False, objProductKeyInfo, objLastAllowedOfficialVersionInfo)
                            End If
                        Else
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call to GetLastSoftwareVersionAllowed() Failed to find the LAST ALLOWED Version Info for the Product Key!", 0, 0, False, genmTraceLineColor.Faulted, True, False, -1)
                            ' Without a comparison target the version is refused.
                            GetLastSoftwareVersionAllowed(False, objProductKeyInfo, objLastAllowedOfficialVersionInfo)
                        End If

                    ' Unlimited updates allow any non-blacklisted version without a date check.
                    Case genmFeatureLimit.Unlimited
                        'This version of the software is valid so return true.
                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ProductKeyInfo.Edition.Features(SoftwareUpdates) -> Unlimited", 0, 0, False, genmTraceLineColor.None, True, False, -1)
                        venmIsSoftwareVersionAllowed_Results = genmIsSoftwareVersionAllowed_Result.VersionChkQuerySuccessful_VersionAllowed
                        IsSoftwareVersionAllowed = True
                End Select
            End If
        Else
            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft Call to GetCurrentVersionInfo() Failed to find the Software Version Info for THIS INSTANCE of the Foxtrot Suite!", 0, 0, False, genmTraceLineColor.Faulted, True, False, -1)
            ' If the running version's info cannot be found, the version is refused and the last
            ' official allowed version is still reported.
            GetLastSoftwareVersionAllowed(False, objProductKeyInfo, objLastAllowedOfficialVersionInfo)
        End If

        ' Errors are ignored from here so the exit trace is always written.
        On Error Resume Next
        udtLastAllowedVersionInfo = Nothing
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)
        Exit Function

' Resume Next continues after the failing statement, so an error leaves whatever results were
' already assigned, starting from the refusal defaults.
ErrHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErr, strErr, 0, genmTraceLineColor.Faulted, -1)
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErr, strErr)
        Resume Next

    End Function

    ''' <summary>
    ''' Adds a warning only when mblnFoxtrotX is set. gblnAlviTroContentverseBuild picks which of
    ''' the two texts is used.
    ''' </summary>
    Private Sub PostInvalidLicWarning_FoxtrotX(ByRef strSplashScreenMessage As String)

        ' Errors here are only traced before resuming; unlike the other methods, this handler does
        ' not call MyPrintErr.
        On Error GoTo ErrHandler
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.None, -1)

        If mblnFoxtrotX Then
            If gblnAlviTroContentverseBuild = False Then
                AppendMsg(strSplashScreenMessage, "Foxtrot Extender requires a license to operate.")
            Else
                AppendMsg(strSplashScreenMessage, "Contentverse Enabler requires a license to operate.")
            End If
        End If

        On Error Resume Next
        Exit Sub

ErrHandler:
        Dim lngErr As Integer = Err.Number
        Dim strErr As String = Err.Description
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErr, strErr, 0, genmTraceLineColor.Faulted, -1)
        Resume Next

    End Sub

#Region "Events"
    ''' <summary>
    ''' Handlers receive the obtained CEdition object.
    ''' </summary>
    Public Delegate Sub AftObtainingEditionInfoEventHandler(objEdition As CEdition)
    ''' <summary>
    ''' Handlers get the update kind plus the icon key, bar text and link text to display.
    ''' </summary>
    Public Delegate Sub DisplayReleaseUpdateNotificationBarEventHandler(ByVal venmProductVersionUpdate As genmProductVersionUpdate, ByVal strIconKey As String, ByVal strNotificationBarText As String, ByVal strLinkText As String)
    ''' <summary>
    ''' The message is passed ByRef, so a handler can replace the text that the raising code
    ''' continues with.
    ''' </summary>
    Public Delegate Sub FTNotifyEventHandler(ByRef strMsg As String)
#End Region

End Class
