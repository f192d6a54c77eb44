' Decides licence-related startup outcomes and version facts for the activation helper. It blocks
' startup when a non-trial licence has gone more than 365 days without contacting the server, and
' it decides whether a broadcast message applies to the running product. Version work goes through
' mobjLicenseActivation.QueryVersions for the product of the CProductKeyInfo passed in: one method
' finds the record matching the running build, another picks the newest version the key may update
' to, and two text helpers turn a CVersionInfo into display strings. Each method sets a default
' result first, then on any error traces and prints it and resumes at the next statement, so a
' failure yields the default or a partly computed result instead of an exception.
Imports FOXDiag.modDiag
Imports FOXConstants.modConstants_ProductInfo
Imports FOXWin32
Imports FOXEnum.modEnumeration
Imports FOXEnum
Imports FOXWin32.modUtils
Imports FOXClientLicense.CProtPlusLicenseHelper

Partial Public Class CLicenseActivationHelper
    Implements IDisposable

    ''' <summary>
    ''' Enforces the Offline Licensing Limit.
    ''' </summary>
    ''' <param name="objPPLicenseHelper"></param>
    ''' <param name="strSplashScreenMessage"></param>
    ''' <param name="venmStartupStep"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnforceOfflineLicenseLimit(ByRef objPPLicenseHelper As CProtPlusLicenseHelper, ByRef strSplashScreenMessage As String, ByRef venmStartupStep As FOXEnum.menmStartupStep) As Boolean

        ' The thread ID is read once so every trace line written by this method is tagged with the
        ' calling thread.
        Dim intThreadID As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId

        On Error GoTo EH

        ' The default is True, so startup is allowed unless the over-365-days branch below sets
        ' False. Trial licences and short offline periods keep this value.
        EnforceOfflineLicenseLimit = True
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0, , intThreadID)
        End If

        ' Trial licences skip the offline check entirely and return True.
        If objPPLicenseHelper.TrialLicense Then
            ' Do Nothing
        Else
            ' The last contact date is built from separate year, month and day parts, so it
            ' carries no time of day and starts at midnight.
            Dim dteLastContactDate As Date = New Date(objPPLicenseHelper.LastContactDate_Year, objPPLicenseHelper.LastContactDate_Month, objPPLicenseHelper.LastContactDate_Day)
            Dim dteCurrentDate As Date = Now()

            If Not (mobjDiag Is Nothing) Then
                ' The trace prints both dates as MM/dd/yyyy, so the time of day held in the
                ' current date is not shown.
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "LastContactDate(" & String.Format("{0:MM/dd/yyyy}", dteLastContactDate) & ") -> Current Date(" & String.Format("{0:MM/dd/yyyy}", dteCurrentDate) & ")", , , , , , , intThreadID)
            End If
            ' DateDiff with DateInterval.Day counts the days from the last contact to now. The
            ' week arguments only matter for week-based intervals. A last contact date later than
            ' now gives a negative count, which passes the limit check below.
            Dim lngDaysElapsed As Long = DateDiff(DateInterval.Day, dteLastContactDate, dteCurrentDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            If Not (mobjDiag Is Nothing) Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "lngDaysElapsed = " & lngDaysElapsed, , , , , , , intThreadID)
            End If

            '************************************************************************************************************************
            If lngDaysElapsed > 365 Then
                ' Reached only when more than 365 days have passed. A count of exactly 365 still
                ' allows startup, and 366 blocks it.
                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Client has been OFFLINE for > 365 Days (" & lngDaysElapsed & ") -> Prevent Client from starting!", , , , , , , intThreadID)
                End If
                ' (365days): Prevent Client from starting...
                AppendMsg(strSplashScreenMessage, "This application has been offline for " & lngDaysElapsed & " days and cannot start." & vbCrLf &
                                                    "To resolve this issue, please allow access to the internet to update your license or" & vbCrLf &
                                                    "contact technical support to re-activate your license at support@vendor.example Or 1-800-555-0100.")
                ' The caller learns the reason in three ways: the text appended to
                ' strSplashScreenMessage, this startup step value, and the False return.
                venmStartupStep = FOXEnum.menmStartupStep.OFFLINE_LIMIT_IS_EXCEEDED
                EnforceOfflineLicenseLimit = False
            Else
                ' Only the trace is written on this path. The result stays True and
                ' venmStartupStep is left as the caller passed it.
                If Not (mobjDiag Is Nothing) Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Client has been OFFLINE for <= 365 Days (" & lngDaysElapsed & ") -> Allow Client to start!", , , , , , , intThreadID)
                End If
            End If
            '************************************************************************************************************************
        End If

        ' Turning on Resume Next here keeps a failing exit trace from jumping back into EH.
        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), , , intThreadID)
        End If

        Exit Function
EH:
        ' The error number and description are copied into locals first, so the trace and print
        ' calls below receive the original error.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        ' Resume Next returns to the statement after the one that failed. The method carries on
        ' from there and returns whatever result had been set by then.
        Resume Next

    End Function

    ''' <summary>
    ''' Gets the name of the local machine/computer.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLocalMachineName() As String

        On Error GoTo EH

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        ' The empty default stays as the result if the next call raises, because Resume Next skips
        ' the failed assignment.
        GetLocalMachineName = ""
        ' The name comes from the shared mobjFTWin32Helper instance. If that instance is Nothing
        ' or its call fails, the error is handled and the empty string is returned.
        GetLocalMachineName = mobjFTWin32Helper.GetComputerName()

        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Shows the Broadcast message for the CURRENT product AND Version.
    ''' </summary>
    ''' <param name="objProductKeyInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HandleShowBroadcastMessage(ByRef objProductKeyInfo As CProductKeyInfo) As Boolean

        On Error GoTo EH

        ' False by default. These cases all return False: products outside the four listed cases,
        ' a key whose ShowBroadcastMsg is off, and a product whose own broadcast flag is off.
        HandleShowBroadcastMessage = False
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        ' Only four product values are handled. Any other current product skips the Case block and
        ' falls through to CleanUp with False.
        Select Case mvenmCurrentProduct

            '************************************************************************************************************************
            Case genmProduct.FOXTROT_ADMINISTRATOR, genmProduct.FOXTROT_SUITE, genmProduct.FOXTROT_LEGACY, genmProduct.FOXTROT_EXTENDER

                ' ShowBroadcastMsg says whether a message is linked to the product at all. The
                ' per-app flags below then decide whether this particular app shows it.
                If Not objProductKeyInfo.ShowBroadcastMsg Then
                    '********************************************************************************************************
                    ' No broadcast messages linked to any Versions for the CURRENT product

                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "No broadcast messages found.")
                    End If
                    '********************************************************************************************************

                Else

                    '*********************************************************************************************************
                    ' At least one Broadcast message found linked to ANY Version for the CURRENT product
                    If Not (mobjDiag Is Nothing) Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "A broadcast message was FOUND.")
                    End If
                    ' Each product value is paired with its own flag on the key: administrator
                    ' with BroadcastToAC, suite with BroadcastToFT, legacy with BroadcastToLE, and
                    ' extender with BroadcastToFTX. A message flagged only for a different app
                    ' reaches the Else branch.
                    If mvenmCurrentProduct = genmProduct.FOXTROT_ADMINISTRATOR AndAlso objProductKeyInfo.BroadcastToAC Then

                        '*****************************************************************************************************
                        ' Foxtrot Administrator -> Admin Console
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The user Is running Foxtrot Administrator. The Broadcast Message will be SHOWN.")
                        End If
                        '*****************************************************************************************************

                    ElseIf mvenmCurrentProduct = genmProduct.FOXTROT_SUITE AndAlso objProductKeyInfo.BroadcastToFT Then

                        '******************************************************************************************************
                        ' Foxtrot Suite
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The user Is running " & gstrPRODUCT_NAME_FOXTROT & ". The Broadcast Message will be SHOWN.")
                        End If
                        '******************************************************************************************************

                    ElseIf mvenmCurrentProduct = genmProduct.FOXTROT_LEGACY AndAlso objProductKeyInfo.BroadcastToLE Then

                        '******************************************************************************************************
                        ' Foxtrot Legacy
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The user Is running Foxtrot Legacy. The Broadcast Message will be SHOWN.")
                        End If

                    ElseIf mvenmCurrentProduct = genmProduct.FOXTROT_EXTENDER AndAlso objProductKeyInfo.BroadcastToFTX Then
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The user Is running Foxtrot Extender. The Broadcast Message will be SHOWN.")
                        End If
                    Else
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The Broadcast Message Is Not set to be shown in this app. The Broadcast Message will be SUPPRESSED.")
                        End If
                        ' Jumping to CleanUp skips the cursor reset below and leaves the result
                        ' False.
                        GoTo CleanUp
                    End If
                    '******************************************************************************************************

                    If Not (mobjDiag Is Nothing) Then
                        ' Line breaks in the message are replaced with "|" and outer spaces are
                        ' trimmed, so the trace entry stays on one line.
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE displaying Broadcast Message: '" & Replace(Trim(objProductKeyInfo.BroadcastMsg), vbCrLf, "|") & "'")
                    End If
                    ' The mouse pointer is set back to the default arrow before True is reported.
                    ' The message text is not displayed here; the caller acts on the True result.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    '********************************************************************************************************

                    HandleShowBroadcastMessage = True

                End If
                '************************************************************************************************************************

        End Select

' CleanUp is reached both by normal fall-through and by the GoTo above. From here on it only
' writes the outcome and the exit to the trace.
CleanUp:
        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then
                ' The outcome trace reads the key's ProductKey and BroadcastMsg. Under Resume
                ' Next, a failure while reading them skips that trace line instead of changing the
                ' result.
                If HandleShowBroadcastMessage Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Return True -> " & "ProductKey = " & objProductKeyInfo.ProductKey & _
                                          " -> Display Broadcast Msg -> '" & objProductKeyInfo.BroadcastMsg & "'")
                Else
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Return False -> " & "ProductKey = " & objProductKeyInfo.ProductKey & _
                                          " -> Do NOT display Broadcast Msg")
                End If
            End If
        End If

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function


#Region "CURRENT APP VERSION RELATED"


    ''' <summary>
    ''' Looks up the version record for the running build. It queries every version of the key's
    ''' product and returns the first one whose major, minor and revision equal
    ''' mintFTSuiteVersionMajor, mintFTSuiteVersionMinor and mintFTSuiteVersionRevision. It returns
    ''' False, with objCurrentVersionInfo set to Nothing, when the key is Nothing, the query fails
    ''' or nothing matches.
    ''' </summary>
    Private Function GetCurrentVersionInfo(ByRef objProductKeyInfo As CProductKeyInfo, ByRef objCurrentVersionInfo As CVersionInfo) As Boolean

        Dim objVersionInfos As CVersionInfos = Nothing
        Dim intVersionInfosCounter As Integer = 0
        Dim lngMaxPossibleVersionInfos As Integer = 0
        Dim strShortErrDescription As String = String.Empty

        On Error GoTo EH

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        GetCurrentVersionInfo = False
        ' The output is cleared up front, so a False return comes with Nothing rather than an
        ' object left from an earlier call.
        objCurrentVersionInfo = Nothing
        If objProductKeyInfo Is Nothing Then
            ' Do Nothing

        Else
            '**********************************************************************************************************************
            If mobjLicenseActivation.QueryVersions(objProductKeyInfo.ProductID, True, objVersionInfos, lngMaxPossibleVersionInfos, strShortErrDescription) Then
                ' The collection is indexed from 1. The search stops at the first exact three-part
                ' match, so duplicate entries for the same version resolve to the one listed
                ' earliest.
                For intVersionInfosCounter = 1 To objVersionInfos.Count
                    If objVersionInfos.Item(intVersionInfosCounter).MajorVersion = mintFTSuiteVersionMajor AndAlso objVersionInfos.Item(intVersionInfosCounter).MinorVersion = mintFTSuiteVersionMinor AndAlso objVersionInfos.Item(intVersionInfosCounter).RevisionVersion = mintFTSuiteVersionRevision Then
                        objCurrentVersionInfo = objVersionInfos.Item(intVersionInfosCounter)
                        GetCurrentVersionInfo = True
                        Exit For
                    End If
                Next
                '**********************************************************************************************************************
            End If

        End If

        On Error Resume Next

        ' Only the local reference to the collection is dropped. The matched item stays reachable
        ' through objCurrentVersionInfo.
        objVersionInfos = Nothing

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Formats a version as "Major.Minor", adding ".Revision" only when the revision is above zero.
    ''' For example, 7, 2, 0 gives "7.2" and 7, 2, 3 gives "7.2.3". Nothing gives "Unknown".
    ''' </summary>
    Private Function GetCurrentVersionAsText(objCurrentVersionInfo As CVersionInfo) As String

        Dim strTemp As String = ""

        On Error GoTo EH

        GetCurrentVersionAsText = ""

        If objCurrentVersionInfo Is Nothing Then
            strTemp = "Unknown"

        Else
            ' IIf evaluates both branches before choosing one. That is harmless here because both
            ' branches only build strings.
            strTemp = objCurrentVersionInfo.MajorVersion & "." & objCurrentVersionInfo.MinorVersion &
                        IIf(objCurrentVersionInfo.RevisionVersion > 0, "." & objCurrentVersionInfo.RevisionVersion, "")
        End If

        On Error Resume Next

        ' The result is assigned after Resume Next is on. If formatting failed, the method still
        ' returns strTemp as it stood, which is empty.
        GetCurrentVersionAsText = strTemp

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function

#End Region


#Region "SILENT UPDATE RELATED"

    '14336 GetLastSoftwareVersionAllowed() updated to set blacklisted and unofficial ver as not allow to retrieve


    Private Function GetLastSoftwareVersionAllowed(blnIncludeUnofficialVersions As Boolean, ByRef objProductKeyInfo As CProductKeyInfo, ByRef objLastAllowedVersionInfo As CVersionInfo) As Boolean

        ' Holds the best candidate so far. When blnIncludeUnofficialVersions is True it can hold
        ' an unofficial version. The method returns the newest version this key may update to: the
        ' key's SoftwareUpdates feature caps which release dates qualify, and among the qualifying
        ' versions the latest release day wins.
        Dim objLastAllowedOfficialVersionInfo As CVersionInfo = Nothing
        Dim objVersionInfos As CVersionInfos = Nothing
        Dim intVersionInfosCounter As Integer = 0
        Dim lngMaxPossibleVersionInfos As Integer = 0
        Dim strShortErrDescription As String = String.Empty

        On Error GoTo EH

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        GetLastSoftwareVersionAllowed = False
        ' The output is cleared first, so a False return, whether from a Nothing key, a failed
        ' query or no qualifying version, comes with Nothing.
        objLastAllowedVersionInfo = Nothing

        If objProductKeyInfo Is Nothing Then
            ' Do Nothing

        Else
            '**********************************************************************************************************************
            If mobjLicenseActivation.QueryVersions(objProductKeyInfo.ProductID, True, objVersionInfos, lngMaxPossibleVersionInfos, strShortErrDescription) Then

                If Not (mobjDiag Is Nothing) Then
                    ' Written only when QueryVersions reports success. A failed query writes no
                    ' trace item here and ends with False.
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "SUCCESSFULLY obtained the Versions Info from the Activation Server")
                End If

                ' The collection is indexed from 1. Blacklisted versions are excluded in both
                ' modes. OfficialVersion is required only when blnIncludeUnofficialVersions is
                ' False.
                For intVersionInfosCounter = 1 To objVersionInfos.Count
                    '********************************************************************************************************
                    If (blnIncludeUnofficialVersions AndAlso Not objVersionInfos.Item(intVersionInfosCounter).Blacklisted) OrElse
                       (Not blnIncludeUnofficialVersions AndAlso objVersionInfos.Item(intVersionInfosCounter).OfficialVersion AndAlso Not objVersionInfos.Item(intVersionInfosCounter).Blacklisted) Then

                        '**********************************************************************************************************************
                        If Not (mobjDiag Is Nothing) Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "")
                                mobjDiag.AddTraceDivider()
                                ' The divider and blank line mark where each candidate begins in
                                ' the trace. The candidate is logged before the date rules decide
                                ' whether it qualifies.
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "VersionInfos(" & intVersionInfosCounter.ToString &
                                                      ") Version Major -> " & objVersionInfos.Item(intVersionInfosCounter).MajorVersion &
                                                      ", Minor -> " & objVersionInfos.Item(intVersionInfosCounter).MinorVersion &
                                                      ", Revision -> " & objVersionInfos.Item(intVersionInfosCounter).RevisionVersion)
                            End If
                        End If
                        '**********************************************************************************************************************

                        Select Case objProductKeyInfo.Edition.Features(genmFeatureID.SoftwareUpdates).Value
                            ' The SoftwareUpdates feature value is read again for each version. A
                            ' value other than None, Limited or Unlimited matches no Case, so no
                            ' version qualifies and the method returns False.
                            Case genmFeatureLimit.None
                                ' Under None, only versions released on or before the key's
                                ' CreatedOn qualify, so the key gets nothing released after it was
                                ' created. This test compares full date-time values.
                                If Not (mobjDiag Is Nothing) Then
                                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "ProductKeyInfo.Edition.Features(SoftwareUpdates) -> None")
                                End If

                                ' Ensure that cVersionInfo.ReleaseDate <= objProductKeyInfo.CreatedOn
                                '*************************************************************************************************
                                If objVersionInfos.Item(intVersionInfosCounter).ReleaseDate <= objProductKeyInfo.CreatedOn Then
                                    '**********************************************************************************************************************
                                    If Not (mobjDiag Is Nothing) Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "VersionInfos(" & intVersionInfosCounter.ToString & ").ReleaseDate -> [" & objVersionInfos.Item(intVersionInfosCounter).ReleaseDate.ToString() & "]" &
                                                                  " <= objProductKeyInfo.CreatedOn -> [" & objProductKeyInfo.CreatedOn.ToString() & "]")
                                        End If
                                    End If
                                    '**********************************************************************************************************************

                                    If objLastAllowedOfficialVersionInfo Is Nothing Then
                                        ' The first qualifying version seeds the candidate. Later
                                        ' ones replace it only if their release day is strictly
                                        ' later. DateValue drops the time, so a version released
                                        ' at 17:00 does not replace one released at 09:00 on the
                                        ' same day; the earlier-listed one wins ties.
                                        objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)

                                    ElseIf DateValue(objVersionInfos.Item(intVersionInfosCounter).ReleaseDate) > DateValue(objLastAllowedOfficialVersionInfo.ReleaseDate) Then
                                        ' The current "objVersionInfos.Item(intVersionInfosCounter)" is NEWER than the current
                                        ' "objLastAllowedOfficialVersionInfo".
                                        objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)
                                    End If

                                Else
                                    '**********************************************************************************************************************
                                    If Not (mobjDiag Is Nothing) Then
                                        ' Logged in red, and the version is skipped without
                                        ' touching the current candidate.
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                                           "NOT ALLOWED -> VersionInfos(" & intVersionInfosCounter.ToString & ").ReleaseDate is GREATER THAN ProductKeyInfo.CreatedOn:", , , , genmTraceLineColor.Red)
                                    End If
                                    '**********************************************************************************************************************
                                End If
                            Case genmFeatureLimit.Limited
                                ' Under Limited, the cap is UpdatesEndOn instead of CreatedOn. A
                                ' version released at or before that moment qualifies.
                                If Not (mobjDiag Is Nothing) Then
                                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "ProductKeyInfo.Edition.Features(SoftwareUpdates) -> Limited")
                                End If

                                ' Ensure that: objVersionInfos.Item(intVersionInfosCounter).ReleaseDate <= objProductKeyInfo.UpdatesEndOn
                                '*************************************************************************************************
                                If objVersionInfos.Item(intVersionInfosCounter).ReleaseDate <= objProductKeyInfo.UpdatesEndOn Then
                                    '**********************************************************************************************************************
                                    If Not (mobjDiag Is Nothing) Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "VersionInfos(" & intVersionInfosCounter.ToString & ").ReleaseDate -> [" & objVersionInfos.Item(intVersionInfosCounter).ReleaseDate.ToString() & "]" &
                                                                  " <= ProductKeyInfo.UpdatesEndOn -> [" & objProductKeyInfo.UpdatesEndOn.ToString() & "]")
                                        End If
                                    End If
                                    '**********************************************************************************************************************

                                    If objLastAllowedOfficialVersionInfo Is Nothing Then
                                        ' Seeding and replacement follow the same day-only rule as
                                        ' the None case, so ties again keep the earlier-listed
                                        ' version.
                                        objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)

                                    ElseIf DateValue(objVersionInfos.Item(intVersionInfosCounter).ReleaseDate) > DateValue(objLastAllowedOfficialVersionInfo.ReleaseDate) Then
                                        ' The current "objVersionInfos.Item(intVersionInfosCounter)" is NEWER than the current
                                        ' "objLastAllowedOfficialVersionInfo".
                                        objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)
                                    End If

                                Else
                                    '**********************************************************************************************************************
                                    If Not (mobjDiag Is Nothing) Then
                                        ' This trace prints the release date through DateValue,
                                        ' without its time, while the test above compared the full
                                        ' value.
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(),
                                                           "VersionInfos(" & intVersionInfosCounter.ToString & ").ReleaseDate -> [" & DateValue(objVersionInfos.Item(intVersionInfosCounter).ReleaseDate).ToString() & "]" &
                                                           " GREATER THAN ProductKeyInfo.UpdatesEndOn -> [" & objProductKeyInfo.UpdatesEndOn.ToString() & "]", , , , genmTraceLineColor.Red)
                                    End If
                                    '**********************************************************************************************************************
                                End If
                            Case genmFeatureLimit.Unlimited
                                ' Under Unlimited there is no date cap. Only the blacklist filter
                                ' applies, plus the official filter when it is switched on.
                                If Not (mobjDiag Is Nothing) Then
                                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "ProductKeyInfo.Edition.Features(SoftwareUpdates) -> Unlimited")
                                End If

                                If objLastAllowedOfficialVersionInfo Is Nothing Then
                                    ' The first surviving version seeds the candidate. Only a
                                    ' strictly later release day replaces it, as in the other two
                                    ' cases.
                                    objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)

                                ElseIf DateValue(objVersionInfos.Item(intVersionInfosCounter).ReleaseDate) > DateValue(objLastAllowedOfficialVersionInfo.ReleaseDate) Then
                                    ' The current "objVersionInfos.Item(intVersionInfosCounter)" is NEWER than the current
                                    ' "objLastAllowedOfficialVersionInfo".
                                    objLastAllowedOfficialVersionInfo = objVersionInfos.Item(intVersionInfosCounter)
                                End If
                        End Select
                    End If
                    '********************************************************************************************************

                Next

                ' The outputs are set only when at least one version qualified. Otherwise the
                ' method keeps its False result and Nothing output.
                If objLastAllowedOfficialVersionInfo IsNot Nothing Then
                    objLastAllowedVersionInfo = objLastAllowedOfficialVersionInfo
                    GetLastSoftwareVersionAllowed = True
                End If
            End If
            '**********************************************************************************************************************

        End If

        On Error Resume Next

        ' Only the local references are dropped. The chosen item is still reachable through
        ' objLastAllowedVersionInfo.
        objLastAllowedOfficialVersionInfo = Nothing
        objVersionInfos = Nothing

        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod(), 0)
        End If

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Formats a version as "Version Major.Minor", adding ".Revision" whenever the revision is
    ''' non-zero. For example, 5, 1, 0 gives "Version 5.1" and 5, 1, 2 gives "Version 5.1.2".
    ''' Nothing gives "Unknown". Unlike GetCurrentVersionAsText, it adds a prefix and treats an
    ''' all-zero version as unknown.
    ''' </summary>
    Private Function GetLastSoftwareVersionAllowedText(objLastAllowedOfficialVersionInfo As CVersionInfo) As String

        Dim strTemp As String = ""

        On Error GoTo EH

        GetLastSoftwareVersionAllowedText = ""

        If Not objLastAllowedOfficialVersionInfo Is Nothing Then
            With objLastAllowedOfficialVersionInfo
                ' All three parts equal to zero count as no real version, so "Unknown" is returned
                ' rather than "Version 0.0".
                If .MajorVersion = 0 AndAlso .MinorVersion = 0 AndAlso .RevisionVersion = 0 Then
                    strTemp = "Unknown"
                Else
                    strTemp = "Version " & .MajorVersion
                    strTemp = strTemp & "." & .MinorVersion
                    ' A zero revision is omitted, so 3, 4, 0 gives "Version 3.4" rather than
                    ' "Version 3.4.0".
                    If Not .RevisionVersion = 0 Then strTemp = strTemp & "." & .RevisionVersion

                End If
            End With

        Else
            strTemp = "Unknown"
        End If

        On Error Resume Next

        ' The result is assigned after Resume Next is on. An error while building the text still
        ' returns strTemp in whatever state it had reached.
        GetLastSoftwareVersionAllowedText = strTemp

        Exit Function
EH:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Not (mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription, 0)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
        Resume Next

    End Function

#End Region


End Class
