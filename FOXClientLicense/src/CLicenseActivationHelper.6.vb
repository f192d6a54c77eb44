' Checks a locally stored license when no internet connection is available, writes the license
' server path to a profile file, works out which machine and domain own a license path, and checks
' an online license pool. VerifyLicense_NoInternet reads a loaded CProtPlusLicenseHelper and
' fields shared across the partial class, such as mobjDiag, mblnBotMode, mblnFoxtrotX and
' mintTrialDaysRemaining. It reports each failure through a ByRef splash message and a ByRef
' startup step. AcquireDomainAndMachineName fills the shared fields mstrMachineName and
' mstrDomainName. Both verification methods compare domain, then machine, then path, and use error
' numbers 1, 2 and 3 for those three mismatches. Every method traces through mobjDiag, and its On
' Error handler logs through MyPrintErr and resumes at the next statement.
Imports FOXDiag
Imports FOXEnum
Imports FOXClientLicense.modLicense

Partial Public Class CLicenseActivationHelper
    Implements IDisposable

#Region " Private Variables "


#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Decides from the stored license alone whether startup may continue. The checks run in a
    ''' fixed order and the first failing one decides the outcome: disabled product key, offline use
    ''' forbidden, domain mismatch (error 1), machine mismatch (error 2), path mismatch (error 3),
    ''' then the license counts. Each branch that fails a check appends a message to
    ''' strSplashScreenMessage, sets venmStartupStep to SS_ActivateProduct and sets the result to
    ''' False. objPPLicenseHelper is read without a Nothing check.
    ''' </summary>
    Public Function VerifyLicense_NoInternet(ByRef objPPLicenseHelper As CProtPlusLicenseHelper, ByVal strLicensePath As String, ByVal strDomainName As String, ByVal strMachineName As String, ByRef strSplashScreenMessage As String, ByRef venmStartupStep As FOXEnum.menmStartupStep) As Boolean

        Dim blnRetVal As Boolean = False

        Dim strFirstLicPath As String = String.Empty
        Dim strSecondLicPath As String = String.Empty

        On Error GoTo PROC_ERR

        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0)
            End If
        End If

        ' The result starts as True and each failing branch below lowers it, so a run that fails
        ' no check returns True.
        blnRetVal = True

        'If the LicensePath Is the ApplicationDirectory' OR Is an Installed LICENSES dir, THEN Search for and Load the Backup License File (if it exists)
        If objPPLicenseHelper.TrialLicense _
            AndAlso Not objPPLicenseHelper.EnterpriseLicenseMode Then
            ' The backup license file is looked for only on trial licenses outside enterprise
            ' mode, and before the trial days are recalculated below.
            objPPLicenseHelper.CheckBackupLicFile_NoInternet()
        End If

        ' This must run before RemainingTrialDays is read, so that the cached count reflects the
        ' refresh. mintTrialDaysRemaining is set here, ahead of every check, so it is updated even
        ' when the license is then rejected.
        objPPLicenseHelper.UpdateRemainingTrialDays()

        'Set mintTrialDaysRemaining
        mintTrialDaysRemaining = objPPLicenseHelper.RemainingTrialDays

        ' A disabled product key ends verification at once, and none of the domain, machine or
        ' path checks run.
        If Not objPPLicenseHelper.ProductKeyEnabled Then
            If (Not mobjDiag Is Nothing) Then
                If (mobjDiag.IsTraceOn) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The Product Key has been DISABLED -> Return FALSE", 0)
                End If
            End If

            ' Both branches fail in the same way; only the support contact in the message depends
            ' on the build flag.
            If Not gblnAlviTroContentverseBuild Then
                AppendMsg(strSplashScreenMessage, "Your Product Key, '" & objPPLicenseHelper.ProductKey & "', has been disabled." & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at support@vendor.example or 1-800-555-0100.")
                venmStartupStep = menmStartupStep.SS_ActivateProduct
            Else
                AppendMsg(strSplashScreenMessage, "Your Product Key, '" & objPPLicenseHelper.ProductKey & "', has been disabled." & vbNewLine & vbNewLine & "For technical support, please contact Alvitro at support@partner.example or 1-800-555-0199.")
                venmStartupStep = menmStartupStep.SS_ActivateProduct
            End If

            blnRetVal = False
        ElseIf objPPLicenseHelper.PreventOfflineUse Then
            ' When the license forbids offline use, verification fails whatever the product. This
            ' branch only decides whether the cursor is reset first.
            If mvenmCurrentProduct = genmProduct.Foxtrot Then
                AppendMsg(strSplashScreenMessage, "This application requires a working internet connection." & vbNewLine & "Please check your connection and try again.")
                venmStartupStep = menmStartupStep.SS_ActivateProduct
            Else
                ' For products other than the one tested above, the mouse cursor is restored to
                ' the default before the message is added.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                AppendMsg(strSplashScreenMessage, "This application requires a working internet connection." & vbNewLine & "Please check your connection and try again.")
                venmStartupStep = menmStartupStep.SS_ActivateProduct
            End If

            blnRetVal = False
        Else
            ' Each path loses one trailing backslash before comparison, so "C:\Licenses\" and
            ' "c:\licenses" match after UCase and Trim. Only one backslash is removed, so
            ' "C:\Licenses\\" still differs.
            strFirstLicPath = strLicensePath
            If Microsoft.VisualBasic.Right(strFirstLicPath, 1) = "\" Then
                strFirstLicPath = Microsoft.VisualBasic.Left(strFirstLicPath, Len(strFirstLicPath) - 1)
            End If

            strSecondLicPath = objPPLicenseHelper.LicensePath
            If Microsoft.VisualBasic.Right(strSecondLicPath, 1) = "\" Then
                strSecondLicPath = Microsoft.VisualBasic.Left(strSecondLicPath, Len(strSecondLicPath) - 1)
            End If

            ' The comparisons ignore case and surrounding spaces, so " corp " matches "CORP". The
            ' domain is checked first, so a license moved to another domain reports error 1 even
            ' when the machine also differs.
            If UCase(Trim(strDomainName)) <> UCase(Trim(objPPLicenseHelper.DomainName)) Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(1) & " -> Return FALSE", 0)
                    End If
                End If

                AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "License Error: " & CStr(1) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")

                venmStartupStep = menmStartupStep.SS_ActivateProduct

                blnRetVal = False
            ElseIf UCase(Trim(strMachineName)) <> UCase(Trim(objPPLicenseHelper.MachineName)) Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(2) & " -> Return FALSE", 0)
                    End If
                End If

                AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "License Error: " & CStr(2) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")

                venmStartupStep = menmStartupStep.SS_ActivateProduct

                blnRetVal = False
            ElseIf UCase(Trim(strFirstLicPath)) <> UCase(Trim(strSecondLicPath)) Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(3) & " -> Return FALSE", 0)
                    End If
                End If

                AppendMsg(strSplashScreenMessage, "The license path is configured incorrectly." & vbNewLine & vbNewLine & "License Error: " & CStr(3) & vbNewLine & vbNewLine & "Please verify the license path in the 'Configure' view of the Foxtrot Administrator.")

                venmStartupStep = menmStartupStep.SS_ActivateProduct

                blnRetVal = False
            ElseIf objPPLicenseHelper.SuiteLicenseCount <= 0 Then
                '' license count is zero: If this is RPA, and the license path hasn't changed, then make sure FoxBotLicenseCount is zero too
                If Not objPPLicenseHelper.RPAGUIDMatchesFTSuiteGUID(Trim(objPPLicenseHelper.LicensePath)) Then
                    'this is a rpa server license that has changed to a suite license, so force foxbotlicensecount to zero
                    objPPLicenseHelper.UpdateLicFile_FoxBotLicenseCount(Trim(objPPLicenseHelper.LicensePath), 0)
                    ' The property is cleared along with the file, so the bot-mode test below
                    ' reads zero at once; without this it would still see the earlier FoxBot
                    ' count.
                    objPPLicenseHelper.FoxBotLicenseCount = 0
                    objPPLicenseHelper.UpdateLicFile_FoxBotSiteLicense(Trim(objPPLicenseHelper.LicensePath), False)
                    objPPLicenseHelper.FoxBotSiteLicense = False
                End If

                ' With a zero suite count, the mode decides the outcome. Bot mode passes when
                ' FoxBotLicenseCount is above zero or FoxBotSiteLicense is set, and mblnFoxtrotX
                ' mode passes on its own count or site license. Feature license model 3 always
                ' fails, and every other case fails. A passing branch leaves the result True.
                If mblnBotMode Then
                    ' For example, a count of 0 with FoxBotSiteLicense True passes, but a count of
                    ' 0 with no site license fails.
                    If objPPLicenseHelper.FoxBotLicenseCount <= 0 AndAlso Not objPPLicenseHelper.FoxBotSiteLicense Then
                        'the check for objPPLicenseHelper.FoxBotLicenseCount <> GUID_FOXBOT_ZERO may not be needed
                        If (Not mobjDiag Is Nothing) Then
                            If (mobjDiag.IsTraceOn) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "License has ZERO licenses AND there are NO FoxBot Licenses: Activation is REQUIRED -> Return FALSE", 0)
                            End If
                        End If

                        AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                        venmStartupStep = menmStartupStep.SS_ActivateProduct

                        blnRetVal = False
                    End If
                ElseIf mblnFoxtrotX Then     '3.6.0 FT Stability Single server
                    If objPPLicenseHelper.FTXLicenseCount <= 0 AndAlso Not objPPLicenseHelper.FTXSiteLicense Then
                        If (Not mobjDiag Is Nothing) Then
                            If (mobjDiag.IsTraceOn) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "License has ZERO licenses AND there are NO FoxtrotX Licenses: Activation is REQUIRED -> Return FALSE", 0)
                            End If
                        End If

                        ' PostInvalidLicWarning_FoxtrotX receives the splash message before the
                        ' generic activation text is appended to it.
                        PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                        AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                        venmStartupStep = menmStartupStep.SS_ActivateProduct

                        blnRetVal = False
                    End If
                ElseIf objPPLicenseHelper.FeatureLicenseModel = 3 Then
                    'with offline keys, if the suite license is set to zero, it's likely because the key allows no-internet access
                    AppendMsg(strSplashScreenMessage, "This application requires a working internet connection." & vbNewLine & "Please check your connection and try again.")
                    venmStartupStep = menmStartupStep.SS_ActivateProduct

                    blnRetVal = False
                Else
                    ' This is the fallback for a zero suite count outside bot and mblnFoxtrotX
                    ' modes when the feature license model is not 3.
                    If (Not mobjDiag Is Nothing) Then
                        If (mobjDiag.IsTraceOn) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "License has ZERO licenses: Activation is REQUIRED -> Return FALSE", 0)
                        End If
                    End If

                    AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)

                    venmStartupStep = menmStartupStep.SS_ActivateProduct

                    blnRetVal = False
                End If


            Else
                'suite license count > 0
                'with this change, we may no longer need Case of objPPLicenseHelper.SuiteLicenseCount <= 0

                If Not objPPLicenseHelper.RPAGUIDMatchesFTSuiteGUID(Trim(objPPLicenseHelper.LicensePath)) Then
                    'this is a rpa server license that has changed to a suite license, so force foxbotlicensecount to zero
                    objPPLicenseHelper.UpdateLicFile_FoxBotLicenseCount(Trim(objPPLicenseHelper.LicensePath), 0)
                    ' This is the same reset as in the zero-count branch. It must come before the
                    ' bot-mode test, which reads FoxBotLicenseCount and FoxBotSiteLicense.
                    objPPLicenseHelper.FoxBotLicenseCount = 0
                    objPPLicenseHelper.UpdateLicFile_FoxBotSiteLicense(Trim(objPPLicenseHelper.LicensePath), False)
                    objPPLicenseHelper.FoxBotSiteLicense = False
                End If

                ' With a positive suite count, only bot mode can still fail; every other mode is
                ' accepted.
                If mblnBotMode Then
                    If objPPLicenseHelper.FoxBotLicenseCount <= 0 AndAlso Not objPPLicenseHelper.FoxBotSiteLicense Then
                        'the check for objPPLicenseHelper.FoxBotLicenseCount <> GUID_FOXBOT_ZERO may not be needed
                        If (Not mobjDiag Is Nothing) Then
                            If (mobjDiag.IsTraceOn) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "License has ZERO licenses AND there are NO FoxBot Licenses: Activation is REQUIRED -> Return FALSE", 0)
                            End If
                        End If

                        AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                        venmStartupStep = menmStartupStep.SS_ActivateProduct

                        blnRetVal = False
                        ' Jumps straight to the exit, so the "Valid License" trace below is not
                        ' written; the result is already False.
                        GoTo PROC_EXIT
                    End If
                End If

                ' Reached with the result still True, so the exit block will call
                ' PopulateEnterpriseEditionInfo.
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Valid License -> Return TRUE", 0)
                    End If
                End If

            End If
        End If

' Every path leaves through this block. On Error Resume Next here means a failure in
' PopulateEnterpriseEditionInfo or in the exit trace is skipped rather than re-entering the
' handler, so the value assigned below is still returned.
PROC_EXIT:
    On Error Resume Next

    ' Edition details are loaded only for a license that passed every check.
    If blnRetVal Then
        'bug 18855
        PopulateEnterpriseEditionInfo()
    End If

    VerifyLicense_NoInternet = blnRetVal

    If (Not mobjDiag Is Nothing) Then
        If (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0)
        End If
    End If

    Exit Function

' The handler logs the error and sets the result to False. Resume Next then continues at the
' statement after the one that failed, so the remaining statements of that branch still run.
PROC_ERR:
    Dim lngErrNum As Integer, strErrDesc As String
    lngErrNum = Err.Number
    strErrDesc = Err.Description
    If (Not mobjDiag Is Nothing) Then
        If (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        End If
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
    blnRetVal = False
    Resume Next
End Function

''' <summary>
''' Writes mstrLicensePath as the "Server" value under the "SessionMgr" section of the profile file
''' at mstrFTSessionControlPath, through the helper's WritePrivateProfileString. Both fields must be
''' set before the call.
''' </summary>
Public Sub WriteLicensePath()

    On Error GoTo PROC_ERR

    If (Not mobjDiag Is Nothing) Then
        If (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0)
        End If
    End If

    mobjFTWin32Helper.WritePrivateProfileString("SessionMgr", "Server", mstrLicensePath, mstrFTSessionControlPath)

PROC_EXIT:
    On Error Resume Next

    If (Not mobjDiag Is Nothing) Then
        If (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0)
        End If
    End If

    Exit Sub

' A failed write is logged and skipped, and the caller receives no result because this is a Sub.
PROC_ERR:
    Dim lngErrNum As Integer, strErrDesc As String
    lngErrNum = Err.Number
    strErrDesc = Err.Description
    If (Not mobjDiag Is Nothing) Then
        If (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        End If
    End If
    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
    Resume Next
End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Sets mstrMachineName and mstrDomainName from the licence path. A local path gives this
    ''' computer and its domain. A mapped drive or UNC path gives the server named by the path. Any
    ''' other path, or one that names no machine, gives this computer with an empty domain.
    ''' </summary>
    Private Sub AcquireDomainAndMachineName(ByVal strLicensePath As String)

        Dim blnIsMappedDrive As Boolean = False
        Dim blnIsUNCPath As Boolean = False
        Dim blnIsLocalPath As Boolean = False

        Dim strPath As String = ""
        Dim strDriveLetter As String = String.Empty

        Dim lngPathToFilePos As Integer = 0

        On Error GoTo PROC_ERR

        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0)
            End If
        End If

        ' Both fields are cleared first, so values from an earlier call never survive a path that
        ' fails to resolve.
        mstrMachineName = ""
        mstrDomainName = ""

        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "LicensePath='" & strLicensePath & "'")
            End If
        End If

        ' IsLocalPath reports the kind of path through its flag arguments. When it returns False,
        ' only blnIsMappedDrive and blnIsUNCPath are read.
        If mobjFTWin32Helper.IsLocalPath(strLicensePath, blnIsLocalPath, blnIsMappedDrive, blnIsUNCPath) Then
            mstrMachineName = mobjFTWin32Helper.GetComputerName
            ' GetDomainName(True, "") asks for this computer's domain; the remote branches below
            ' pass False and the server name instead.
            mstrDomainName = GetDomainName(True, "")

            If (Not mobjDiag Is Nothing) Then
                If (mobjDiag.IsTraceOn) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "IsLocalPath returned -> True; DomainName='" & mstrDomainName & "'; MachineName='" & mstrMachineName & "'")
                End If
            End If
        Else
            If (Not mobjDiag Is Nothing) Then
                If (mobjDiag.IsTraceOn) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "IsLocalPath returned -> False; LicensePath is a Mapped Drive or UNC Path")
                End If
            End If

            If blnIsMappedDrive Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "LicensePath is a MAPPED Drive")
                    End If
                End If

                strPath = Trim(strLicensePath)

                ' A drive letter followed by a colon is required. For example, "Z:\Lic" has ":" at
                ' position 2, so "Z:" is taken below. A path that fails this test leaves the
                ' machine empty, and the exit block then substitutes this computer.
                If Not (Mid(strPath, 2, 1) = ":") Then
                    If (Not mobjDiag Is Nothing) Then
                        If (mobjDiag.IsTraceOn) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "LicensePath is a MAPPED Drive -> Path='" & strPath & "' -> NOT a Valid Drive Letter -> Exit Sub")
                        End If
                    End If

                    GoTo PROC_EXIT
                End If

                strDriveLetter = Microsoft.VisualBasic.Left(strPath, 2)

                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef call to GetUNCPath() -> MAPPED Drive Letter => '" & strDriveLetter & "'")
                    End If
                End If

                ' mstrMachineName is passed for GetUNCPath to fill with the server behind the
                ' drive letter. If it stays empty, no domain lookup is made.
                mobjFTWin32Helper.GetUNCPath(strDriveLetter, mstrMachineName)

                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft call to GetUNCPath() -> MachineName='" & mstrMachineName & "'")
                    End If
                End If
            ElseIf blnIsUNCPath Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "LicensePath is a UNC Path")
                    End If
                End If

                ' Drops the first two characters, the "\\" prefix, so the server name is the text
                ' up to the next backslash. For example, "\\SRV01\Share\Lic" becomes
                ' "SRV01\Share\Lic", InStr finds position 6, and the machine is "SRV01".
                strPath = Mid(strLicensePath, 3)

                lngPathToFilePos = InStr(1, strPath, "\")
                ' A path with no further backslash, such as "\\SRV01", gives position 0, and
                ' position 1 would give an empty name. Both cases leave the machine empty.
                If lngPathToFilePos > 1 Then
                    mstrMachineName = Microsoft.VisualBasic.Left(strPath, lngPathToFilePos - 1)
                Else
                    mstrMachineName = ""
                End If

                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "MachineName='" & mstrMachineName & "'")
                    End If
                End If
            End If

            ' The domain is looked up only when a server name was found; otherwise it stays empty,
            ' as cleared above.
            If mstrMachineName <> "" Then
                mstrDomainName = GetDomainName(False, mstrMachineName)
            End If

            If (Not mobjDiag Is Nothing) Then
                If (mobjDiag.IsTraceOn) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "DomainName='" & mstrDomainName & "'")
                End If
            End If
        End If

PROC_EXIT:
        On Error Resume Next
        ' A path that names no machine (empty, or a UNC path written with slashes) counts as this
        ' computer, so VerifyLicense never sees an empty machine name.
        If Trim(mstrMachineName) = "" Then mstrMachineName = If(Environment.MachineName <> "", Environment.MachineName, "localhost")

        Exit Sub

' Errors are logged and execution resumes at the next statement, so a failed lookup leaves the
' fields at whatever values they had reached. The exit block still applies the machine-name
' fallback.
PROC_ERR:
        Dim lngErrNum As Integer, strErrDesc As String
        lngErrNum = Err.Number
        strErrDesc = Err.Description
        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Queries the online license pool for the product key and narrows the entries in stages,
    ''' keeping those that match the domain, then the machine, then the path. It returns the error
    ''' for the first stage left empty, so an entry must match all three to give PoolOk. The
    ''' comparisons work as in VerifyLicense_NoInternet: trimmed, case-insensitive, and without one
    ''' trailing backslash on paths.
    ''' </summary>
    Private Function CheckMissingLicPoolProperty(ByVal strProductKey As String, ByVal strDomainName As String, ByVal strMachineName As String, ByVal strLicensePath As String) As genmLicensePoolError

        Dim intLoop As Integer

        Dim utypLicenseArray As LicensePoolInfo()
        Dim utypLicenseArrayByDomain As LicensePoolInfo()
        Dim utypLicenseArrayByMachine As LicensePoolInfo()
        Dim utypLicenseArrayByPath As LicensePoolInfo()

        Dim strPoolPath As String = String.Empty
        Dim strTempPath As String = String.Empty

        On Error GoTo PROC_ERR

        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0)
            End If
        End If

        ' The default result, which stays in place when QueryProductKeyLicensePoolInfo returns
        ' False.
        CheckMissingLicPoolProperty = genmLicensePoolError.PoolNone

        ' Sets the shared activation object's Timeout to 10000 before the query; the value is not
        ' restored afterwards.
        mobjLicenseActivation.Timeout = 10000

        If mobjLicenseActivation.QueryProductKeyLicensePoolInfo(utypLicenseArray, strProductKey) Then

            ' Each filtered array keeps slot 0 unused and appends matches from index 1, so UBound
            ' equals the number of matches. For example, with five pool entries of which two are
            ' in the domain, UBound(utypLicenseArrayByDomain) is 2, and a UBound of 0 means no
            ' match.
            ReDim utypLicenseArrayByDomain(0)
            'To Check That Domain Is Not Empty
            For intLoop = 0 To UBound(utypLicenseArray)
                ' The domain pass scans the whole query result from index 0, while the machine and
                ' path passes start at 1 to skip the empty slot.
                If UCase(Trim(utypLicenseArray(intLoop).Domain)) = UCase(Trim(strDomainName)) Then
                    ReDim Preserve utypLicenseArrayByDomain(UBound(utypLicenseArrayByDomain) + 1)
                    utypLicenseArrayByDomain(UBound(utypLicenseArrayByDomain)) = utypLicenseArray(intLoop)
                End If
            Next intLoop

            ' When no entry matches the domain, the check stops here with PoolDomain, and machine
            ' and path are not compared.
            If UBound(utypLicenseArrayByDomain) = 0 Then
                If (Not mobjDiag Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(1), 0)
                    End If
                End If
                CheckMissingLicPoolProperty = genmLicensePoolError.PoolDomain
            Else
                ReDim utypLicenseArrayByMachine(0)
                'To Check That Machine Is Not Empty
                For intLoop = 1 To UBound(utypLicenseArrayByDomain)
                    ' Only entries that already match the domain are compared by machine, so a
                    ' matching machine name under another domain does not count.
                    If UCase(Trim(utypLicenseArrayByDomain(intLoop).Machine)) = UCase(Trim(strMachineName)) Then
                        ReDim Preserve utypLicenseArrayByMachine(UBound(utypLicenseArrayByMachine) + 1)
                        utypLicenseArrayByMachine(UBound(utypLicenseArrayByMachine)) = utypLicenseArrayByDomain(intLoop)
                    End If
                Next intLoop

                If UBound(utypLicenseArrayByMachine) = 0 Then
                    If (Not mobjDiag Is Nothing) Then
                        If (mobjDiag.IsTraceOn) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(2), 0)
                        End If
                    End If
                    CheckMissingLicPoolProperty = genmLicensePoolError.PoolMachine
                Else
                    ReDim utypLicenseArrayByPath(0)
                    'To Check That Path Is Not Empty
                    For intLoop = 1 To UBound(utypLicenseArrayByMachine)

                        'Bug #1294
                        'This Issue has Been Fixed Here
                        strTempPath = strLicensePath
                        ' The caller's path is normalised the same way on every pass. For example,
                        ' a pool path "\\SRV\Lic\" and a caller path "\\srv\lic" match once the
                        ' trailing backslash is removed and both are upper-cased.
                        If Microsoft.VisualBasic.Right(strTempPath, 1) = "\" Then
                            strTempPath = Microsoft.VisualBasic.Left(strTempPath, Len(strTempPath) - 1)
                        End If

                        strPoolPath = utypLicenseArrayByMachine(intLoop).Path
                        If Microsoft.VisualBasic.Right(strPoolPath, 1) = "\" Then
                            strPoolPath = Microsoft.VisualBasic.Left(strPoolPath, Len(strPoolPath) - 1)
                        End If

                        If UCase(Trim(strPoolPath)) = UCase(Trim(strTempPath)) Then
                            ReDim Preserve utypLicenseArrayByPath(UBound(utypLicenseArrayByPath) + 1)
                            utypLicenseArrayByPath(UBound(utypLicenseArrayByPath)) = utypLicenseArrayByMachine(intLoop)
                        End If
                    Next intLoop

                    If UBound(utypLicenseArrayByPath) = 0 Then
                        If (Not mobjDiag Is Nothing) Then
                            If (mobjDiag.IsTraceOn) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CStr(3), 0)
                            End If
                        End If

                        CheckMissingLicPoolProperty = genmLicensePoolError.PoolPath
                    Else

                        If (Not mobjDiag Is Nothing) Then
                            If (mobjDiag.IsTraceOn) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "VALID License - NO Error!", 0)
                            End If
                        End If
                        ' At least one pool entry matches the domain, the machine and the path.
                        CheckMissingLicPoolProperty = genmLicensePoolError.PoolOk
                    End If
                End If
            End If
        Else
            If (Not mobjDiag Is Nothing) Then
                If (mobjDiag.IsTraceOn) Then
                    ' For a failed query, the error number and description are read from the first
                    ' element of the returned array.
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Call to QueryProductKeyLicensePoolInfo() FAILED! -> Error: " & CStr(utypLicenseArray(0).infoError.Number) & "; Err Desc: " & utypLicenseArray(0).infoError.Description)
                End If
            End If
        End If

PROC_EXIT:
        On Error Resume Next

        Exit Function

' Errors are logged and execution resumes at the next statement, so the function returns whichever
' pool result was last assigned.
PROC_ERR:
        Dim lngErrNum As Integer, strErrDesc As String
        lngErrNum = Err.Number
        strErrDesc = Err.Description
        If (Not mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErrNum, strErrDesc)
        Resume Next
    End Function

#End Region

End Class
