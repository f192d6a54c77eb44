' Decides at startup whether the session may run. It opens the protected license files through the
' pp_* licensing library, copies their counts and flags into mobjLicActivationHelper, and then
' claims one seat as a numbered semaphore lock file under the license server's System folder.
' GetLicense picks the file name and password from gblnSingleSeat, gblnDistributor and DemoMode,
' opens RPA2.lf and then the main license file, and branches first on the expire mode ("N" or "D")
' and then on mobjWorkstation.LicenseType. It leaves its outcome in shared state: gblnLicensed,
' mintSemNum, mintBotLicNum, mintRunCounter, and the global file and semaphore handles. Failures
' never raise: they append text to strSplashScreenMessage and set venmStartupStep, and a failed
' seat grab calls FreeLicenses and retries the whole open sequence from the label 100.
Imports FOXClientLicense
Imports FOXConstants.modConstants_ArbitraryStrings
Imports FOXConstants.modConstants_ProductInfo
Imports FOXConstants.modConstants_VerInfo
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEncrypt
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject.modBizScript
Imports FOXProject.modProject
Imports FOXSession.modSession
Imports FOXSession.modCSSession
Imports FOXSession.enumConstants
Imports FOXWin32
Imports FOXWin32API

Partial Public Class CSession
    Implements IDisposable, IControlCore, ISession

#Region "'Foxtrot Session' Function Specific"
    ''' <summary>
    ''' Returns whatever gblnLicensed holds when control reaches LicenseExit, so every path meant to
    ''' succeed must set that global before jumping there. strSplashScreenMessage only grows through
    ''' AppendMsg. The method's own statements only ever set venmStartupStep to failedPPLicFileOpen.
    ''' objRecordSet is not read here and is only handed on to GetFoxBotSiteLicense or
    ''' GetFTXLicense. Errors never reach the caller, because both error handlers end in Resume
    ''' Next.
    ''' </summary>
    Private Function GetLicense(ByRef strSplashScreenMessage As String, ByRef venmStartupStep As menmStartupStep, ByRef objRecordSet As DAO.Recordset) As Boolean
        '^
        '*******************************************************************************
        '   Function:   GetLicense
        '
        '   Abstract:   This function does the licensing stuff and "makes Foxtrot run"
        '               by encasing the general flow for actively picking up/working
        '               with the license(s) on Foxtrot startup.
        '
        '*******************************************************************************
        '$
        Dim strTemp As New System.Text.StringBuilder(60, 60)
        ' Holds the status of the most recent pp_* call and is overwritten by each one, so every
        ' test of it must come directly after the call it refers to.
        Dim intRetVal As Integer = 0                                        ' I/O: Return Value From DLL
        Dim strLicensePath As String = String.Empty                         ' I/O: Full License File Path
        ' Receives only the bare file name chosen below (for example "FTSuite.lf"). FinishPath
        ' then joins it onto the server or virtual-store folder to build strLicensePath.
        Dim strLicFile As String = String.Empty                             ' I/O: Full License File Path
        ' The same password is passed to both pp_lfopen calls, so RPA2.lf is opened with whichever
        ' password the edition selection below picked for the main file.
        Dim strLicPwd As String = String.Empty                              ' I/O: License Password
        ' Set to True just before each MkDir. LicDirErrorHandler resets it to False, so the check
        ' that follows MkDir skips the GoTo 100 retry when the folder could not be created.
        Dim blnCreateLicDir As Boolean = False                              ' L: Determines if the license folder should be created at 'strLicensePath'
        Dim ptrCommand As IntPtr = IntPtr.Zero
        ' Filled by GetSemaphoreFileName after a seat is locked and then parsed for the seat
        ' number. It is also passed to GetLFSemaphoreFileForBot on the bot fallback path.
        Dim strFilename As String = String.Empty                            ' O: The name of the semaphore object
        Dim semstktemp As modppAPI.semInfo
        ' Holds the 1-based position where "FTES" or "RPA2" starts in strFilename. InStr gives 0
        ' when the prefix is absent.
        Dim intPos As Integer = 0                                           ' L: Position to parse in strFilename
        Dim strSemNum As String = String.Empty                              ' L: The semaphore number, parsed from strFilename
        ' It is never cleared, so the FreeLicenses retry happens at most once per call. Any later
        ' seat failure goes to the folder-creation branch or the all-licenses-in-use message
        ' instead.
        Dim blnLicensingRetry As Boolean = False                            ' L: Set once the licenses were freed for a second try
        ' These locals receive pp_getvarnum outputs. They start at 0, which is the value the "Bef"
        ' trace lines print before each read. On a GoTo 100 retry they keep whatever the previous
        ' pass left in them.
        Dim intTotalSuiteLicenses As Integer = 0
        Dim intTotalFTXLicenses As Integer = 0
        Dim intFTXSiteLicense As Integer = 0
        Dim intFoxBotLicenseCount As Integer = 0
        Dim intFoxBotSiteLicense As Integer = 0
        Dim intPreventOfflineUse As Integer = 0
        ' Only set in the enterprise branch when LicenseSvrPath is non-empty. In every other case
        ' it stays empty when it is handed to the first pp_lfopen.
        Dim strRPA2PhysicalPath As String = String.Empty
        ' Run count read from RPA2.lf, later merged into mintRunCounter.
        Dim intRunCount As Integer

        ' Any runtime error in the body jumps to ErrorHandler, which logs it and resumes at the
        ' next statement, so one failing step doesn't halt the rest of the licensing flow.
        On Error GoTo ErrorHandler

        'initialize
        GetLicense = False
        ' Cleared first because it becomes the return value: any path that leaves without a bypass
        ' or a successful seat grab reports False.
        gblnLicensed = False

        With semstktemp
            .strbldFileName = New System.Text.StringBuilder(256, 256)
            .hwndSemiHandle = IntPtr.Zero
        End With

        'Check to see if we are skipping Licening Build Flag is Set.
        If mobjBuildDef.IgnoreLicensing Then
            ' The IgnoreLicensing build flag skips every file and semaphore operation. The session
            ' is treated as licensed single-seat with one suite, FTX and bot license, and control
            ' falls straight through to LicenseExit.
            mobjSessionSettings.DemoMode = False
            gblnLicensed = True
            With mobjLicActivationHelper
                .TotalSuiteLicenses = 1
                .TotalFTXLicenses = 1
                .TotalFoxBotLicenses = 1
            End With
            gblnSingleSeat = True
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
              mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjBuildDef = " & mobjBuildDef.ToString & " -> mobjBuildDef.IgnoreLicensing = " & CStr(mobjBuildDef.IgnoreLicensing) & " -> Set gblnLicensed = True -> TotalSuiteLicenses = " & CStr(mobjLicActivationHelper.TotalSuiteLicenses) & " -> TotalFTXLicenses = " & CStr(mobjLicActivationHelper.TotalFTXLicenses) & " -> gblnSingleSeat = " & CStr(gblnSingleSeat))

        Else

            'Set session settings defaults so that we can detect if errors happen during initializing values
            With mobjLicActivationHelper
                ' Counts and site flags are zeroed first, so a read that fails or is skipped later
                ' leaves zero rather than a value left over from an earlier call.
                .TotalSuiteLicenses = 0
                .TotalFTXLicenses = 0
                .TotalFoxBotLicenses = 0
                .FoxBotSiteLic = False
                .FTXSiteLic = False
                .TrialMode = False
            End With

100:        On Error GoTo ErrorHandler
            ' If version is standalone, only the lic file path changes
            If gblnSingleSeat Then
                ' Every GoTo 100 retry re-enters just above here. The file name, password and
                ' paths are therefore recomputed and both license files are reopened into the same
                ' global handles. A single-seat distributor always uses ftssd.lf; other
                ' single-seat clients get the demo or the standard single-seat file depending on
                ' DemoMode.
                If gblnDistributor Then
                    strLicFile = "ftssd.lf"
                    strLicPwd = "DISTRIBUTOR_LICENSE_PASSWORD"
                Else
                    ' DemoMode only changes which file and password are used, here and in the
                    ' enterprise branch; the reads that follow treat every file the same way.
                    If mobjSessionSettings.DemoMode = True Then
                        strLicFile = "FTSSDemo.lf"
                        strLicPwd = "TRIAL_LICENSE_PASSWORD"
                    Else
                        strLicFile = "fteSS.lf"
                        strLicPwd = "SINGLE_SEAT_LICENSE_PASSWORD"
                    End If
                End If
                ' The single-seat path always joins the file name onto LicenseSvrPath and never
                ' sets strRPA2PhysicalPath.
                strLicensePath = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, strLicFile)
            Else
                'EnterpriseVersion
                If mobjSessionSettings.DemoMode = True Then
                    ' Enterprise clients use mstrLICENSE_FILE_PASSWORD for the full suite file and
                    ' the trial password for the demo file.
                    strLicFile = "FTEDemo.lf"
                    strLicPwd = "TRIAL_LICENSE_PASSWORD"
                Else
                    strLicFile = "FTSuite.lf"
                    strLicPwd = mstrLICENSE_FILE_PASSWORD
                End If
                ' An empty server path leaves both strLicensePath and strRPA2PhysicalPath empty.
                ' The error messages further down then show the server as "[None]".
                If Len(mobjWorkstation.LicenseSvrPath) = 0 Then
                    strLicensePath = ""
                Else
                    ' Foxtrot virtualization does not affect us here
                    ' The license files from the previous version will still be at the original location
                    If mobjLicActivationHelper.IsLfFileInVirtualStore Then
                        strLicensePath = mobjFTWin32.FinishPath(mobjLicActivationHelper.LfFileVirtualStorePath, strLicFile)
                        strRPA2PhysicalPath = mobjFTWin32.FinishPath(mobjLicActivationHelper.LfFileVirtualStorePath, "RPA2.lf")
                    Else
                        strLicensePath = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, strLicFile)
                        strRPA2PhysicalPath = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "RPA2.lf")
                    End If
                End If
            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "IsLfFileInVirtualStore = " & CStr(mobjLicActivationHelper.IsLfFileInVirtualStore) & " -> strLicensePath = '" & strLicensePath & "' -> gblinSingleSeat = " & CStr(gblnSingleSeat))

            ' The licensing library is checked with pp_libtest before any file is touched. Any
            ' result other than PP_OKTEST logs DllNotTested, appends a message and ends startup
            ' with failedPPLicFileOpen.
            If pp_libtest(1518238629) <> PP_OKTEST Then
                'Tell user Licensing Library could not be loaded
                mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.DllNotTested, , , , strLicensePath, , , , , , , , , , )
                ' For single-seat clients, gblnAlviTroContentverseBuild only decides which support
                ' contact text is appended. Enterprise clients are sent to their administrator
                ' instead.
                If gblnSingleSeat Then
                    If Not gblnAlviTroContentverseBuild Then
                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Invalid Licensing Library. For technical support, please contact Cytemex at support@vendor.example or (555) 010-0100.")
                    Else
                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Invalid Licensing Library. For technical support, please contact Alvitro at support@partner.example or 1-800-555-0100.")
                    End If
                Else
                    mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Invalid Licensing Library. Please contact your Foxtrot Administrator to update your licenses.")
                End If
                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
            End If

            'Check for the unique number license file.
            intRetVal = pp_lfopen(strRPA2PhysicalPath, 0, 1, strLicPwd, gptrPPRPA2FileHandle)
            ' RPA2.lf is opened before the main file, into gptrPPRPA2FileHandle. If that open
            ' fails, startup ends here and the main license file is never opened.
            If intRetVal <> PP_SUCCESS Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                  mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_lfopen() for RPA2.lf FAILED -> intRetVal (" & CStr(intRetVal) & ") <> PP_SUCCESS")

                mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.PPOpenFileFail, , , , strLicensePath, , , , , , , , , , )

                ' ERR_MISSING_FILE and ERR_FILE_ACCESS_DENIED get messages that name the
                ' configured server; every other failing status gets the generic not-permitted
                ' text. IIf evaluates both of its arguments, which does no harm here because both
                ' are plain string concatenations.
                If intRetVal = ERR_MISSING_FILE Then
                    mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Error " & intRetVal & ":  The " & gstrPRODUCT_NAME_FOXTROT & " license is missing." & vbCrLf & vbCrLf & "This client is currently configured for the following server:  " & IIf(mobjWorkstation.LicenseSvrPath = "", "[None]", "'" & mobjWorkstation.LicenseSvrPath & "'") & vbCrLf & vbCrLf & "If you need access to this application, please contact your Administrator.")
                ElseIf intRetVal = ERR_FILE_ACCESS_DENIED Then
                    mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Error " & intRetVal & ":  The " & gstrPRODUCT_NAME_FOXTROT & " license is inaccessible." & vbCrLf & vbCrLf & "This client is currently configured for the following server:  " & IIf(mobjWorkstation.LicenseSvrPath = "", "[None]", "'" & mobjWorkstation.LicenseSvrPath & "'") & vbCrLf & vbCrLf & "If you need access to this application, please contact your Administrator.")
                Else
                    mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Error " & intRetVal & ":  " & gstrPRODUCT_NAME_FOXTROT & " could not be started because you are not permitted to run this application." & vbCrLf & vbCrLf & "If you need access to this application, please contact your Administrator.")
                End If
                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
            End If
            ' The run counter comes from RPA2.lf, and Math.Max keeps the larger of the file value
            ' and the current mintRunCounter. For example, file 5 with counter 7 gives 7, and file
            ' 9 with counter 7 gives 9. A failed read sets the counter to 0 rather than keeping
            ' the old value.
            intRetVal = pp_getvarnum(gptrPPRPA2FileHandle, PP_RUN, intRunCount)
            If intRetVal = PP_SUCCESS Then
                mintRunCounter = System.Math.Max(intRunCount, mintRunCounter)
            Else 'It is ok not to read the run counter from the RPA Licence files.
                mintRunCounter = 0
            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                  mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarchar() returned mintRunCounter = " & CStr(mintRunCounter))



            ' The main license file goes into gptrPPLicFileHandle. Every suite and FTX count read
            ' and the FTES semaphore below use that handle, so startup cannot continue without it.
            intRetVal = pp_lfopen(strLicensePath, 0, 1, strLicPwd, gptrPPLicFileHandle)
            If intRetVal <> PP_SUCCESS Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                  mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_lfopen() FAILED -> intRetVal (" & CStr(intRetVal) & ") <> PP_SUCCESS")
                mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.PPOpenFileFail, , , , strLicensePath, , , , , , , , , , )
                ' Single-seat clients are told to reinstall, while enterprise clients get the
                ' server path so an administrator can check workstation configuration. Both cases
                ' end with failedPPLicFileOpen.
                If gblnSingleSeat Then
                    If Not gblnAlviTroContentverseBuild Then
                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "License files not found.  Please reinstall " & gstrPRODUCT_NAME_FOXTROT & " or for technical support, please contact Cytemex at support@vendor.example or (555) 010-0100.")
                        venmStartupStep = menmStartupStep.failedPPLicFileOpen
                    Else
                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "License files not found.  Please reinstall " & gstrPRODUCT_NAME_FOXTROT & " or for technical support, please contact Alvitro at support@partner.example or 1-800-555-0100.")
                        venmStartupStep = menmStartupStep.failedPPLicFileOpen
                    End If
                Else
                    mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Error initializing Foxtrot Session. Please contact your Foxtrot Administrator to check your workstation configuration (via the Foxtrot Administrator) and network access and try again.  This client is currently configured for the following server:" & vbNewLine & vbNewLine & IIf(mobjWorkstation.LicenseSvrPath = "", "[None]", "'" & mobjWorkstation.LicenseSvrPath & "'"))
                    venmStartupStep = menmStartupStep.failedPPLicFileOpen
                End If
                GoTo LicenseExit
            End If
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
              mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_lfopen() SUCCEEDED -> intRetVal (" & CStr(intRetVal) & ") = PP_SUCCESS")

            ' Reads the expire mode into strTemp, a StringBuilder whose capacity and maximum are
            ' both 60 characters. If the call fails, strTemp stays empty, its first character
            ' matches neither "N" nor "D", and the function reaches LicenseExit with gblnLicensed
            ' still False.
            intRetVal = pp_getvarchar(gptrPPLicFileHandle, PP_EXPIREMODE, strTemp)
            If intRetVal <> PP_SUCCESS Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                   mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "The Call to pp_getvarchar Failed.", , genmTraceLineColor.mediumRed)
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                   mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "The Call to pp_getvarchar was Succcessful.")
            End If

            'Check for an invalid expiration type
            'NOTE: _Expire files only come into play when a Foxtrot license expires, and that doesn't occur
            'if pp_getvarchar() returns PP_SUCCESS
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef 'Left$(UCase$(Trim$(strbldExpireType)),1)' the strbldExpireType.Length -> " & strTemp.Length.ToString)
            ' Only the first character of the trimmed, upper-cased text is compared. So " n" and
            ' "Nx" both take this branch, and any mode that doesn't start with N or D leaves the
            ' session unlicensed.
            If Left$(UCase$(Trim$(strTemp.ToString)), 1) = "N" Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft 'Left$(UCase$(Trim$(strbldExpireType)),1)' -> strbldExpireType = " & strTemp.ToString)
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intTotalSuiteLicenses -> " & intTotalSuiteLicenses.ToString)
                End If

                ' With BotflowLicenseing set, the session is marked licensed single-seat and exits
                ' before any count is read or any semaphore is taken. No seat number is recorded
                ' on this path.
                If mobjLicActivationHelper.BotflowLicenseing = True Then
                    mobjSessionSettings.DemoMode = False
                    gblnLicensed = True
                    gblnSingleSeat = True
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjLicActivationHelper.BotflowLicenseing = " & mobjLicActivationHelper.BotflowLicenseing.ToString & " -> gblnSingleSeat = " & CStr(gblnSingleSeat))
                    GoTo LicenseExit
                End If

                ' This read's status is not tested; TotalSuiteLicenses takes intTotalSuiteLicenses
                ' as it stands after the call. A negative value is clamped to 0 at LicenseExit.
                pp_getvarnum(gptrPPLicFileHandle, PP_TOTAL_SUITE_LICENSES, intTotalSuiteLicenses)
                mobjLicActivationHelper.TotalSuiteLicenses = intTotalSuiteLicenses
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.TotalSuiteLicenses = " & CStr(mobjLicActivationHelper.TotalSuiteLicenses))
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intTotalFTXLicenses -> " & intTotalFTXLicenses.ToString)
                End If

                ' A failed FTX count read sets TotalFTXLicenses to 0 instead of leaving the
                ' pre-call value in place.
                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_TOTAL_FTX_LICENSES, intTotalFTXLicenses)

                If intRetVal = PP_SUCCESS Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intTotalFTXLicenses Success -> " & intTotalFTXLicenses.ToString)
                    mobjLicActivationHelper.TotalFTXLicenses = intTotalFTXLicenses
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intTotalFTXLicenses Failed -> " & intTotalFTXLicenses.ToString, , genmTraceLineColor.mediumRed)
                    mobjLicActivationHelper.TotalFTXLicenses = 0
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.TotalFTXLicenses = " & CStr(mobjLicActivationHelper.TotalFTXLicenses))
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intFTXSiteLicense -> " & intTotalFTXLicenses.ToString)
                End If

                ' Any nonzero PP_FTX_SITELICENSE value sets FTXSiteLic. A site license then zeroes
                ' TotalFTXLicenses, so readers of mobjLicActivationHelper see FTXSiteLic True with
                ' a count of 0 rather than a seat total.
                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_FTX_SITELICENSE, intFTXSiteLicense)
                If intRetVal = PP_SUCCESS Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intFTXSiteLicense Success -> " & intTotalFTXLicenses.ToString)
                    mobjLicActivationHelper.FTXSiteLic = IIf(intFTXSiteLicense = 0, False, True)
                    If mobjLicActivationHelper.FTXSiteLic Then
                        mobjLicActivationHelper.TotalFTXLicenses = 0
                    End If
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intFTXSiteLicense Failed -> " & intTotalFTXLicenses.ToString, , genmTraceLineColor.mediumRed)
                    mobjLicActivationHelper.FTXSiteLic = False
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.FTXSiteLic = " & CStr(mobjLicActivationHelper.FTXSiteLic))

                ' In BotMode the license type is forced to licFOXBOT before the RPA2 values are
                ' read, which steers the seat grab below to the RPA2 branch whatever the
                ' workstation was configured with. The bot seat count is PP_TOTAL_SUITE_LICENSES
                ' read through the RPA2 handle, not the main file.
                If mobjLicActivationHelper.BotMode = True Then
                    mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intFoxBotLicenseCount -> " & intFoxBotLicenseCount.ToString)
                    intRetVal = pp_getvarnum(gptrPPRPA2FileHandle, PP_TOTAL_SUITE_LICENSES, intFoxBotLicenseCount)
                    If intRetVal = PP_SUCCESS Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intFoxBotLicenseCount Success -> " & intFoxBotLicenseCount.ToString)
                        mobjLicActivationHelper.TotalFoxBotLicenses = intFoxBotLicenseCount
                        mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft pp_getvarnum intFoxBotLicenseCount Failed -> " & intFoxBotLicenseCount.ToString, , genmTraceLineColor.mediumRed)
                        mobjLicActivationHelper.TotalFoxBotLicenses = 0
                    End If
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarchar() returned mobjLicActivationHelper.TotalFoxBotLicenses = " & CStr(mobjLicActivationHelper.TotalFoxBotLicenses))

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intFoxBotLicenseCount -> " & intFoxBotLicenseCount.ToString)
                    ' Variable 9 of the RPA2 file drives FoxBotSiteLic. A nonzero value zeroes
                    ' TotalFoxBotLicenses and switches LicenseType to licUNLIMITED; zero keeps
                    ' licFOXBOT. A failed read clears the flag and leaves LicenseType at
                    ' licFOXBOT.
                    intRetVal = pp_getvarnum(gptrPPRPA2FileHandle, 9, intFoxBotSiteLicense)
                    If intRetVal = PP_SUCCESS Then
                        mobjLicActivationHelper.FoxBotSiteLic = IIf(intFoxBotSiteLicense = 0, False, True)
                        If mobjLicActivationHelper.FoxBotSiteLic Then
                            mobjLicActivationHelper.TotalFoxBotLicenses = 0
                            mobjWorkstation.LicenseType = genmLicenseType.licUNLIMITED
                        Else
                            mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                        End If

                    Else
                        mobjLicActivationHelper.FoxBotSiteLic = False
                    End If
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                         mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarchar() returned mobjLicActivationHelper.FoxBotSiteLic = " & CStr(mobjLicActivationHelper.FoxBotSiteLic))

                End If

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_getvarnum intPreventOfflineUse -> " & intPreventOfflineUse.ToString)
                ' Any nonzero PREVENT_OFFLINE_USE value turns PreventOfflineUse on; zero or a
                ' failed read turns it off.
                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_PREVENT_OFFLINE_USE, intPreventOfflineUse)
                If intRetVal = PP_SUCCESS Then
                    mobjLicActivationHelper.PreventOfflineUse = IIf(intPreventOfflineUse = 0, False, True)
                Else
                    mobjLicActivationHelper.PreventOfflineUse = False
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.PreventOfflineUse = " & CStr(mobjLicActivationHelper.PreventOfflineUse))

                If mobjBuildDef.IgnoreLicensing = False Then
                    ' How the seat is claimed depends on LicenseType. licBASIC locks an FTES file
                    ' through the main license handle, and licFOXBOT locks an RPA2 file through
                    ' the RPA2 handle. licUNLIMITED depends on the bot site license, and any other
                    ' type is handed to GetFTXLicense.
                    If mobjWorkstation.LicenseType = genmLicenseType.licBASIC Then

                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                           mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_semopen -> " & mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\FTES"))

                        'Grab a semaphore to make sure we are only using Licenses we have paid for
                        'If we were successful in locking a semaphore file then proceed if we were to fail then
                        'lets break out of the sub.
                        If pp_semopen(gptrPPLicFileHandle, 0, mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\"), "FTES", gptrSemaphoreFileHandle) = PP_SUCCESS Then
                            ' The session counts as licensed as soon as the lock succeeds. The
                            ' file-name lookup and parse that follow only feed mintSemNum and
                            ' cannot undo gblnLicensed.
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_semopen returned PP_SUCCESS -> Set gblnLicensed = True")
                            gblnLicensed = True

                            ' A failed name lookup is only traced. The parse below then runs on
                            ' whatever strFilename already holds.
                            If Not mobjFTWin32.GetSemaphoreFileName(gptrSemaphoreFileHandle, strFilename) Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to get the name of the semaphore file.")
                            Else
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Semaphore filename = '" & strFilename & "'")
                            End If

                            ' strFilename should have the format:  System\XXX<#>.lck
                            intPos = InStr(1, strFilename, "FTES")
                            ' Example with "System\FTES3.lck": InStr finds FTES at 8, Mid from 12
                            ' gives "3.lck", and the dot is at 2. The length works out to 5 - (5 -
                            ' 1) = 1, so strSemNum becomes "3" and mintSemNum becomes 3. The
                            ' length expression reduces to everything before the first dot. With
                            ' no dot the length is -1, Mid raises an error, and ErrorHandler
                            ' resumes with mintSemNum unchanged.
                            strSemNum = Trim(Mid(strFilename, (intPos + 4)))
                            ' Now strSemNum should be:  <#>.lck
                            strSemNum = Mid(strSemNum, 1,
                                    (Len(strSemNum) - (Len(strSemNum) - (InStr(1, strSemNum, ".") - 1))))
                            ' Now strSemNum should just be:  <#>
                            mintSemNum = CInt(strSemNum)

                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mintSemNum = " & CStr(mintSemNum))
                        Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_semopen FAILED!")

                            ' On the first lock failure, FreeLicenses is called and the whole
                            ' sequence restarts from the label 100, reopening both files. The
                            ' retry flag stops this from happening a second time in the same call.
                            If blnLicensingRetry = False Then
                                FreeLicenses()
                                blnLicensingRetry = True
                                GoTo 100
                            Else
                                ' On a second failure, a multi-seat client whose server
                                ' IsControllerPC accepts reports that all seats are in use and
                                ' quotes TotalSuiteLicenses ("1 license" versus "3 licenses"). In
                                ' the other case the System folder is created and the sequence
                                ' retried.
                                If gblnSingleSeat = False Then
                                    If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                        mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , CStr(mobjLicActivationHelper.TotalSuiteLicenses), , , , , , , )
                                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "All licenses are in use for the current licensing server '" & mobjWorkstation.LicenseSvrPath & "' (authorized for " & mobjLicActivationHelper.TotalSuiteLicenses & IIf(mobjLicActivationHelper.TotalSuiteLicenses = 1, " license", " licenses") & ").  A license can be released and made available for this PC by closing any Foxtrot Client currently running on your network.  Otherwise, please contact your Foxtrot Administrator to check your network permissions for the licensing server.")
                                        venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                                    Else 'NOTE: this condition should only occur with an older system in single-seat mode
                                        ' and the license manager was somehow forced offline; not with the current product
                                        ' version normally running in the workstation single seat flag mode
                                        On Error GoTo LicDirErrorHandler
                                        ' Error handling switches to LicDirErrorHandler just
                                        ' before MkDir, so a failure to create the folder shows
                                        ' the ES100 message instead of being logged and skipped.
                                        blnCreateLicDir = True
                                        ' A backslash is added only when the server path lacks
                                        ' one, so "C:\Lic" and "C:\Lic\" both give
                                        ' "C:\Lic\System".
                                        MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                        ' After a successful MkDir the sequence runs again with
                                        ' blnLicensingRetry still True. If the lock fails once
                                        ' more, MkDir meets an existing folder and raises an
                                        ' error. The handler then clears the flag, which ends the
                                        ' loop.
                                        If blnCreateLicDir = True Then
                                            GoTo 100
                                        End If

                                    End If
                                Else
                                    ' A single-seat client on a controller PC is refused because
                                    ' another suite application already holds the seat, and the
                                    ' history entry records a limit of "1".
                                    If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                        mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , "1", , , , , , , )
                                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  Another myFoxtrot Suite application is already running.  " & vbNewLine & vbNewLine & "Note: Only one application in the myFoxtrot Suite can be running at a time.")
                                        venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                                    Else
                                        'Create license file directory and try to create the semaphore file again
                                        On Error GoTo LicDirErrorHandler
                                        blnCreateLicDir = True
                                        MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                        If blnCreateLicDir = True Then
                                            GoTo 100
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    ElseIf mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT Then
                        'Check the Unique number file and try to grab a semaphore to make sure we are only using Licenses we have paid for.
                        If gptrPPRPA2FileHandle = System.IntPtr.Zero Then

                            ' A zero RPA2 handle stops startup before any bot semaphore is tried,
                            ' because the RPA2 lock needs that handle.
                            mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, gstrPRODUCT_NAME_FOXTROT & " could not be started because no FoxBot license file could be found." & vbNewLine & vbNewLine & "If you need access to this application, please contact your Administrator.")
                            venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                        Else

                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                              mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_semopen -> " & mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\RPA2"))

                            'If we were successful in locking a semaphore file then proceed if we were to fail then
                            'lets break out of the sub.
                            If pp_semopen(gptrPPRPA2FileHandle, 0, mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\"), "RPA2", gptrSemaphoreFileHandle) = PP_SUCCESS Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_semopen returned PP_SUCCESS -> Set gblnLicensed = True")
                                ' As in the FTES branch, a successful RPA2 lock makes the session
                                ' licensed. The parsed number goes to mintBotLicNum, and
                                ' mintSemNum is left alone.
                                gblnLicensed = True

                                If Not mobjFTWin32.GetSemaphoreFileName(gptrSemaphoreFileHandle, strFilename) Then
                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to get the name of the FoxBot semaphore file.")
                                Else
                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "FoxBot Semaphore filename = '" & strFilename & "'")
                                End If


                                ' strFilename should have the format:  System\XXX<#>.lck
                                intPos = InStr(1, strFilename, "RPA2")
                                ' Example with "System\RPA212.lck": RPA2 starts at 8, Mid from 12
                                ' gives "12.lck", the dot is at 3, and the length is 2, so
                                ' mintBotLicNum becomes 12.
                                strSemNum = Trim(Mid(strFilename, (intPos + 4)))
                                ' Now strSemNum should be:  <#>.lck
                                strSemNum = Mid(strSemNum, 1,
                                        (Len(strSemNum) - (Len(strSemNum) - (InStr(1, strSemNum, ".") - 1))))
                                ' Now strSemNum should just be:  <#>
                                mintBotLicNum = CInt(strSemNum)

                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mintBotLicNum = " & CStr(mintBotLicNum))

                            Else
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_semopen FAILED!")

                                ' Same single FreeLicenses-and-reopen retry as the FTES branch,
                                ' driven by the same flag.
                                If blnLicensingRetry = False Then
                                    FreeLicenses()
                                    blnLicensingRetry = True
                                    GoTo 100
                                Else
                                    If gblnSingleSeat = False Then
                                        If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                            ' The history entry quotes TotalFoxBotLicenses rather
                                            ' than the suite count, because this limit concerns
                                            ' RPA2 seats.
                                            mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , CStr(mobjLicActivationHelper.TotalFoxBotLicenses), , , , , , , )
                                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                               mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running in 'FoxBot' mode and there is no RPA2 semaphore file available attempt to obtain a FTSuite.lf semaphore File.")

                                            'Check the edition to confirm the machine was activated as FoxBot.
                                            If DirectCast(mobjLicActivationHelper.Edition.Features.Feature(genmFeatureID.BotLicense).Value, genmFeatureBotLicenseType) = genmFeatureBotLicenseType.Unattended Then
                                                'Running in 'FoxBot' mode and there is no RPA2 semaphore file available attempt to obtain a FTSuite.lf semaphore File.
                                                Dim blnCreateSemLFFiledir As Boolean = False
                                                ' Only an edition whose BotLicense feature is
                                                ' Unattended may fall back to a seat in the main
                                                ' suite file through GetLFSemaphoreFileForBot; other
                                                ' editions get the all-bot-licenses-in-use message.
                                                ' The helper receives the retry flag and the message
                                                ' and step variables, so it can report failures
                                                ' itself.
                                                If GetLFSemaphoreFileForBot(strFilename, blnLicensingRetry, blnCreateSemLFFiledir, strSplashScreenMessage, venmStartupStep) = False Then
                                                    ' If the helper returns False with
                                                    ' blnCreateSemLFFiledir set, the open sequence
                                                    ' restarts from 100. A False result without it is
                                                    ' only traced, and the function moves on to
                                                    ' LicenseExit with whatever gblnLicensed holds.
                                                    If blnCreateSemLFFiledir Then
                                                        GoTo 100
                                                    End If
                                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running in 'FoxBot' mode and there is no RPA2 semaphore file available AND there is no FTSuite.lf semaphore File available.")
                                                Else
                                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                                      mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, gstrPRODUCT_NAME_FOXTROT & " has successfully created the FTSuite semaphore file " & strFilename & " for  Bot " & mobjLicActivationHelper.MachineName)

                                                End If

                                            Else
                                                ' The bot count quoted here is zero whenever the
                                                ' site-license read above succeeded with a nonzero
                                                ' flag, since that read clears TotalFoxBotLicenses.
                                                mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "All Bot licenses are in use for the current licensing server '" & mobjWorkstation.LicenseSvrPath & "' (authorized for " & mobjLicActivationHelper.TotalFoxBotLicenses & IIf(mobjLicActivationHelper.TotalFoxBotLicenses = 1, " license", " licenses") & ").  A license can be released and made available for this PC by closing any FoxBot Client currently running on your network.  Otherwise, please contact your Foxtrot Administrator to check your network permissions for the licensing server.")
                                                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                                            End If

                                        Else 'NOTE: this condition should only occur with an older system in single-seat mode
                                            ' Same folder-creation retry as the licBASIC branch,
                                            ' guarded by LicDirErrorHandler and blnCreateLicDir.
                                            On Error GoTo LicDirErrorHandler
                                            blnCreateLicDir = True
                                            MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                            If blnCreateLicDir = True Then
                                                GoTo 100
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ElseIf mobjWorkstation.LicenseType = genmLicenseType.licUNLIMITED Then

                        ' This branch also requires FoxBotSiteLic. Without it, startup stops with
                        ' the not-permitted message whatever LicenseType says.
                        If Not mobjLicActivationHelper.FoxBotSiteLic Then
                            mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, gstrPRODUCT_NAME_FOXTROT & " could not be started because you are not permitted to run this application" & vbCrLf & vbCrLf & "If you need access to this application, please contact your Administrator.")
                            venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                        Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Foxtrot is running in FoxBot Unlimited mode Bef call GetFoxBotSiteLicense(objRecordSet),")
                            ' GetFoxBotSiteLicense receives the caller's recordset, and a False
                            ' result ends startup. This branch doesn't set gblnLicensed itself, so
                            ' the return value is whatever that global holds at LicenseExit.
                            If Not GetFoxBotSiteLicense(objRecordSet) Then
                                mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Failed to obtain a " & gstrPRODUCT_NAME_FOXTROT & " site license. For technical support, please contact Cytemex at support@vendor.example or (555) 010-0100.")
                                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit

                            End If
                        End If
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Succeess obtained a FoxBot Unlimited, Aft call GetFoxBotSiteLicense(objRecordSet)")


                        ' GetFTXLicense's result is not tested here. GetLicense still returns
                        ' gblnLicensed as it stands after that call.
                        GetFTXLicense(objRecordSet)
                    End If

                Else
                    If mobjBuildDef.IgnoreLicensing Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                          mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjBuildDef.IgnoreLicensing = True Allow FoxTrot to Start.")
                        gblnLicensed = True
                        mintSemNum = 1
                    End If
                End If

            ElseIf Left$(UCase$(Trim$(strTemp.ToString)), 1) = "D" Then
                ' You are in free trial mode
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                   mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Left$(UCase$(Trim$(strbldExpireType.ToString())), 1) = D")

                ' TrialMode is set before any other check in the "D" branch, so it stays set on
                ' every exit from the branch, including the expired one.
                mobjLicActivationHelper.TrialMode = True

                'If the Ignore Licensing Build flag is set, allow to foxtrot to continue.
                If mobjBuildDef.IgnoreLicensing Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                      mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjBuildDef.IgnoreLicensing = True, mobjLicActivationHelper.TrialMode = True Allow FoxTrot to Start.")
                    gintExpireMode = 0
                    gblnLicensed = True
                    With mobjLicActivationHelper
                        .TotalSuiteLicenses = 1
                        .TotalFTXLicenses = 1
                    End With
                    GoTo LicenseExit

                ElseIf mobjLicActivationHelper.TrialDaysRemaining <= 0 Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjLicActivationHelper.TrialDaysRemaining = " & CStr(mobjLicActivationHelper.TrialDaysRemaining))
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                     mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "No more days remaining - license EXPIRED!!")
                    ' Zero or negative TrialDaysRemaining counts as expired. gintExpireMode
                    ' becomes 1, a value such as -3 is stored as 0, and every suite, FTX, bot and
                    ' Botflow count and flag is cleared. The function then exits unlicensed.
                    gintExpireMode = 1
                    With mobjLicActivationHelper
                        .TrialDaysRemaining = 0
                        .TotalSuiteLicenses = 0
                        .TotalFTXLicenses = 0
                        'NOTE: since this is temporary licensing dialog on the fly shopping cart for 
                        'licenses, the LicActivationHelper license arrays and similar, may not really 
                        'represent a valid state of what the license clearance level is; for instance
                        'it may have the incorrect license arrays for FTX rather than for FOXBot license
                        'state in any combination therein during a temporary licensing dialog.   
                        .FTXSiteLic = False

                        .TotalFoxBotLicenses = 0
                        .FoxBotSiteLic = False

                        .BotflowCooldownDays = 0
                        .BotflowLicenseing = False
                        .BotflowSiteLicense = False
                        .TotalBotflowLicenses = 0
                    End With
                    GoTo LicenseExit

                End If
                ' The same Botflow short-circuit as the "N" branch, reached only while the trial
                ' is still valid.
                If mobjLicActivationHelper.BotflowLicenseing = True Then
                    mobjSessionSettings.DemoMode = False
                    gblnLicensed = True
                    gblnSingleSeat = True
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mobjLicActivationHelper.BotflowLicenseing = " & mobjLicActivationHelper.BotflowLicenseing.ToString & " -> gblnSingleSeat = " & CStr(gblnSingleSeat))
                    GoTo LicenseExit
                End If


                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial license is STILL VALID intTotalSuiteLicenses = " & intTotalSuiteLicenses.ToString)
                ' The trial reads mirror the "N" branch: the suite count is taken without testing
                ' its status, and failed FTX, site or offline reads fall back to 0 or False.
                pp_getvarnum(gptrPPLicFileHandle, PP_TOTAL_SUITE_LICENSES, intTotalSuiteLicenses)
                mobjLicActivationHelper.TotalSuiteLicenses = intTotalSuiteLicenses
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intTotalSuiteLicenses = " & intTotalSuiteLicenses.ToString)
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial -> intTotalFTXLicenses = " & intTotalFTXLicenses.ToString)
                End If

                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_TOTAL_FTX_LICENSES, intTotalFTXLicenses)
                If intRetVal = PP_SUCCESS Then
                    mobjLicActivationHelper.TotalFTXLicenses = intTotalFTXLicenses
                Else
                    mobjLicActivationHelper.TotalFTXLicenses = 0
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intRetVal = " & intRetVal.ToString & " intTotalFTXLicenses = " & intTotalFTXLicenses.ToString)
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial -> intFTXSiteLicense = " & intFTXSiteLicense.ToString)
                End If

                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_FTX_SITELICENSE, intFTXSiteLicense)
                If intRetVal = PP_SUCCESS Then
                    mobjLicActivationHelper.FTXSiteLic = IIf(intFTXSiteLicense = 0, False, True)
                    If mobjLicActivationHelper.FTXSiteLic = True Then
                        mobjLicActivationHelper.TotalFTXLicenses = 0
                    End If
                Else
                    mobjLicActivationHelper.FTXSiteLic = False
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intRetVal = " & intRetVal.ToString & " intFTXSiteLicense = " & intFTXSiteLicense.ToString)
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial ->  intFoxBotLicenseCount = " & intFoxBotLicenseCount.ToString)
                End If


                ' BotMode handling matches the "N" branch: LicenseType is forced to licFOXBOT, the
                ' bot count comes through the RPA2 handle, and a nonzero value of variable 9
                ' switches to licUNLIMITED.
                If mobjLicActivationHelper.BotMode = True Then
                    mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                    intRetVal = pp_getvarnum(gptrPPRPA2FileHandle, PP_TOTAL_SUITE_LICENSES, intFoxBotLicenseCount)
                    If intRetVal = PP_SUCCESS Then
                        mobjLicActivationHelper.TotalFoxBotLicenses = intFoxBotLicenseCount
                        mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                    Else
                        mobjLicActivationHelper.TotalFoxBotLicenses = 0
                    End If
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.TotalFoxBotLicenses = " & CStr(mobjLicActivationHelper.TotalFoxBotLicenses))

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intRetVal = " & intRetVal.ToString)
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial ->  intFoxBotSiteLicense = " & intFoxBotSiteLicense.ToString)
                    End If
                    intRetVal = pp_getvarnum(gptrPPRPA2FileHandle, 9, intFoxBotSiteLicense)
                    If intRetVal = PP_SUCCESS Then
                        mobjLicActivationHelper.FoxBotSiteLic = IIf(intFoxBotSiteLicense = 0, False, True)
                        If mobjLicActivationHelper.FoxBotSiteLic Then
                            mobjLicActivationHelper.TotalFoxBotLicenses = 0
                            mobjWorkstation.LicenseType = genmLicenseType.licUNLIMITED
                        Else
                            mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT
                        End If
                    Else
                        mobjLicActivationHelper.FoxBotSiteLic = False
                    End If
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.FoxBotSiteLic = " & CStr(mobjLicActivationHelper.FoxBotSiteLic))
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intRetVal = " & intRetVal.ToString)
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_getvarnum Trial ->  intPreventOfflineUse = " & intPreventOfflineUse.ToString)
                    End If
                End If


                intRetVal = pp_getvarnum(gptrPPLicFileHandle, PP_PREVENT_OFFLINE_USE, intPreventOfflineUse)
                If intRetVal = PP_SUCCESS Then
                    mobjLicActivationHelper.PreventOfflineUse = IIf(intPreventOfflineUse = 0, False, True)
                Else
                    mobjLicActivationHelper.PreventOfflineUse = False
                End If
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_getvarnum() returned mobjLicActivationHelper.PreventOfflineUse = " & CStr(mobjLicActivationHelper.PreventOfflineUse))
                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Aft call to pp_getvarnum Trial -> intRetVal = " & intRetVal.ToString)
                End If


                'Set Flags
                gintExpireMode = 0
                ' The trial seat grab uses the same LicenseType dispatch, lock prefixes, retry
                ' flag and folder-creation steps as the "N" branch. gintExpireMode is reset to 0
                ' first, so a valid trial is never reported as expired.
                If mobjWorkstation.LicenseType = genmLicenseType.licBASIC Then

                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                       mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef call to pp_semopen Trial -> " & mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath & "System\", "FTES"))

                    'Grab a semaphore to make sure we are only using Licenses we have paid for
                    'If we were successful in locking a semaphore file then proceed if we were to fail then
                    'lets break out of the sub.
                    If pp_semopen(gptrPPLicFileHandle, 0, mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\"), "FTES", gptrSemaphoreFileHandle) = PP_SUCCESS Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                           mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_semopen returned PP_SUCCESS -> Set gblnLicensed = True")
                        gblnLicensed = True

                        If Not mobjFTWin32.GetSemaphoreFileName(gptrSemaphoreFileHandle, strFilename) Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                             mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to get the name of the semaphore file.")
                        Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                 mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Semaphore filename = '" & strFilename & "'")
                        End If

                        ' strFilename should have the format:  System\XXX<#>.lck
                        intPos = InStr(1, strFilename, "FTES")
                        ' Same parse as the non-trial FTES branch: "System\FTES3.lck" yields
                        ' mintSemNum 3.
                        strSemNum = Trim(Mid(strFilename, (intPos + 4)))
                        ' Now strSemNum should be:  <#>.lck
                        strSemNum = Mid(strSemNum, 1,
                                      (Len(strSemNum) - (Len(strSemNum) - (InStr(1, strSemNum, ".") - 1))))
                        ' Now strSemNum should just be:  <#>
                        mintSemNum = CInt(strSemNum)

                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                             mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mintSemNum = " & CStr(mintSemNum))
                    Else

                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                         mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_semopen FAILED!")

                        ' This ElseIf chain gives the same order as the nested form in the "N"
                        ' branch: one FreeLicenses retry, then controller or folder handling
                        ' chosen by gblnSingleSeat.
                        If blnLicensingRetry = False Then
                            FreeLicenses()
                            blnLicensingRetry = True
                            GoTo 100
                        ElseIf gblnSingleSeat = False Then

                            If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , CStr(mobjLicActivationHelper.TotalSuiteLicenses), , , , , , , )
                                mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "All licenses are in use for the current licensing server '" & mobjWorkstation.LicenseSvrPath & "' (authorized for " & mobjLicActivationHelper.TotalSuiteLicenses & IIf(mobjLicActivationHelper.TotalSuiteLicenses = 1, " license", " licenses") & ").  A license can be released and made available for this PC by closing any Foxtrot Client currently running on your network.  Otherwise, please contact your Foxtrot Administrator to check your network permissions for the licensing server.")
                                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit

                            Else
                                ' Creating the System folder and retrying covers a multi-seat
                                ' client whose server IsControllerPC rejects; a failed MkDir ends
                                ' in the ES100 message.
                                On Error GoTo LicDirErrorHandler
                                blnCreateLicDir = True
                                MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                If blnCreateLicDir = True Then
                                    GoTo 100
                                End If
                            End If
                        Else

                            If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                ' Like the non-trial single-seat case, the history entry records a
                                ' limit of "1" when another suite application already holds the
                                ' seat.
                                mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , "1", , , , , , , )
                                mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  Another myFoxtrot Suite application is already running.  " & vbNewLine & vbNewLine & "Note: Only one application in the myFoxtrot Suite can be running at a time.")
                                venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit

                            Else
                                On Error GoTo LicDirErrorHandler
                                blnCreateLicDir = True
                                MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                If blnCreateLicDir = True Then
                                    GoTo 100
                                End If
                            End If
                        End If
                    End If

                ElseIf mobjWorkstation.LicenseType = genmLicenseType.licFOXBOT Then

                    'Check the Unique number file and try to grab a semaphore to make sure we are only using Licenses we have paid for.
                    If gptrPPRPA2FileHandle = System.IntPtr.Zero Then

                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, gstrPRODUCT_NAME_FOXTROT & " could not be started because no FoxBot license file could be found." & vbNewLine & vbNewLine & "If you need access to this application, please contact your Administrator.")
                        venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                             mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef pp_semopen() :" & mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\") & "RPA2")
                        'If we were successful in locking a semaphore file then proceed if we were to fail then
                        'lets break out of the sub.
                        If pp_semopen(gptrPPRPA2FileHandle, 0, mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\"), "RPA2", gptrSemaphoreFileHandle) = PP_SUCCESS Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "pp_semopen returned PP_SUCCESS -> Set gblnLicensed = True")
                            ' A successful RPA2 lock licenses the trial session, and the parsed
                            ' number goes to mintBotLicNum.
                            gblnLicensed = True

                            If Not mobjFTWin32.GetSemaphoreFileName(gptrSemaphoreFileHandle, strFilename) Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Failed to get the name of the FoxBot semaphore file.")
                            Else
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                    mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "FoxBot Semaphore filename = '" & strFilename & "'")
                            End If


                            ' strFilename should have the format:  System\XXX<#>.lck
                            intPos = InStr(1, strFilename, "RPA2")
                            ' Same RPA2 parse: "System\RPA212.lck" yields mintBotLicNum 12.
                            strSemNum = Trim(Mid(strFilename, (intPos + 4)))
                            ' Now strSemNum should be:  <#>.lck
                            strSemNum = Mid(strSemNum, 1,
                                    (Len(strSemNum) - (Len(strSemNum) - (InStr(1, strSemNum, ".") - 1))))
                            ' Now strSemNum should just be:  <#>
                            mintBotLicNum = CInt(strSemNum)

                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "mintBotLicNum = " & CStr(mintBotLicNum))


                        Else

                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Call to pp_semopen FAILED!")
                            ' One FreeLicenses-and-reopen retry, then the controller, edition or
                            ' folder handling.
                            If blnLicensingRetry = False Then
                                FreeLicenses()
                                blnLicensingRetry = True
                                GoTo 100
                            ElseIf gblnSingleSeat = False Then
                                If IsControllerPC(mobjWorkstation.LicenseSvrPath) Then
                                    mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.MaxUserCountReached, , , , mobjWorkstation.LicenseSvrPath, , , CStr(mobjLicActivationHelper.TotalFoxBotLicenses), , , , , , , )
                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running in 'FoxBot' mode and there is no RPA2 semaphore file available attempt to obtain a FTSuite.lf semaphore File.")

                                    'Check the edition to confirm the machine was activated as FoxBot.
                                    If DirectCast(mobjLicActivationHelper.Edition.Features.Feature(genmFeatureID.BotLicense).Value, genmFeatureBotLicenseType) = genmFeatureBotLicenseType.Unattended Then


                                        'Running in 'FoxBot' mode and there is no RPA2 semaphore file available attempt to obtain a FTSuite.lf semaphore File.
                                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef Call to GetLFSemaphoreFileForBot()")
                                        Dim blnCreateSemLFFiledir As Boolean = False
                                        ' As in the "N" branch, a False result with
                                        ' blnCreateSemLFFiledir set restarts the sequence from
                                        ' 100; otherwise the failure is only traced.
                                        If GetLFSemaphoreFileForBot(strFilename, blnLicensingRetry, blnCreateSemLFFiledir, strSplashScreenMessage, venmStartupStep) = False Then
                                            If blnCreateSemLFFiledir Then
                                                GoTo 100
                                            End If
                                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                                mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Running in 'FoxBot' mode and there is no RPA2 semaphore file available AND there is no FTSuite.lf semaphore File available.")
                                        Else

                                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                                                      mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, gstrPRODUCT_NAME_FOXTROT & " has successfully created the FTSuite semaphore file " & strFilename & " for  Bot " & mobjLicActivationHelper.MachineName)

                                        End If
                                    Else
                                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "All Bot licenses are in use for the current licensing server '" & mobjWorkstation.LicenseSvrPath & "' (authorized for " & mobjLicActivationHelper.TotalFoxBotLicenses & IIf(mobjLicActivationHelper.TotalFoxBotLicenses = 1, " license", " licenses") & ").  A license can be released and made available for this PC by closing any FoxBot Client currently running on your network.  Otherwise, please contact your Foxtrot Administrator to check your network permissions for the licensing server.")
                                        venmStartupStep = menmStartupStep.failedPPLicFileOpen : GoTo LicenseExit
                                    End If

                                Else 'NOTE: this condition should only occur with an older system in single-seat mode
                                    ' and the license manager was somehow forced offline; not with the current product
                                    ' version normally running in the workstation single seat flag mode
                                    On Error GoTo LicDirErrorHandler
                                    ' Same folder-creation retry for a single-seat client whose
                                    ' server IsControllerPC rejects.
                                    blnCreateLicDir = True
                                    MkDir(mobjWorkstation.LicenseSvrPath & IIf(Right(mobjWorkstation.LicenseSvrPath, 1) = "\", "", "\") & "System")
                                    If blnCreateLicDir = True Then
                                        GoTo 100
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf mobjWorkstation.LicenseType = genmLicenseType.licUNLIMITED Then

                    ' Unlike the "N" branch, these failures set venmStartupStep without an
                    ' explicit GoTo. The enclosing blocks still end at LicenseExit, so the outcome
                    ' is the same.
                    If Not mobjLicActivationHelper.FoxBotSiteLic Then
                        mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, gstrPRODUCT_NAME_FOXTROT & " could not be started because you are not permitted to run this application" & vbCrLf & vbCrLf & "If you need access to this application, please contact your Administrator.")
                        venmStartupStep = menmStartupStep.failedPPLicFileOpen
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef Trial -> (GetFoxBotSiteLicense(objRecordSet)")
                        If Not GetFoxBotSiteLicense(objRecordSet) Then
                            mobjLicActivationHelper.AppendMsg(strSplashScreenMessage, "Failed to obtain a " & gstrPRODUCT_NAME_FOXTROT & " site license. For technical support, please contact Cytemex at support@vendor.example or (555) 010-0100.")
                            venmStartupStep = menmStartupStep.failedPPLicFileOpen

                        End If
                    End If
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
                         mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "Bef Call Trial -> GetFTXLicense(objRecordSet)")
                    ' As in the "N" branch, the FTX path's outcome reaches the caller only through
                    ' gblnLicensed.
                    GetFTXLicense(objRecordSet)
                End If
            End If
        End If

        '***** DETERMINE LICENSE INFO ABOUT CURRENT PRODUCT LICENSES *****
        'Change Value of 'GetLicense' based on if we were able to process the license file.
LicenseExit:
        ' Errors are ignored from here on, so the clamping and tracing cannot send control back
        ' into ErrorHandler, whose Resume Next would otherwise re-enter the exit code.
        On Error Resume Next
        ' Every path, including the bypass, the short-circuits and all failures, funnels through
        ' this assignment, so gblnLicensed is the single source of the result.
        GetLicense = gblnLicensed

        'Just in case...
        With mobjLicActivationHelper
            ' Negative counts are clamped to 0, so -1 becomes 0. TotalFoxBotLicenses is not
            ' clamped here.
            If .TotalSuiteLicenses < 0 Then
                .TotalSuiteLicenses = 0
            End If
            If .TotalFTXLicenses < 0 Then
                .TotalFTXLicenses = 0
            End If
        End With

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "EXITING Function -> gblnLicensed = " & CStr(gblnLicensed))
            mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod)
        End If

        ' Keeps the normal flow from falling into the two handler blocks below.
        Exit Function

' Reached only while a MkDir for the System folder is being attempted. It shows error code ES100
' in a critical message box, wording it by single-seat, gblnAlviTroContentverseBuild or server
' path.
LicDirErrorHandler:  '   Error creating the license folder

        If gblnSingleSeat Then
            ' If version is standalone, only the lic file path changes
            If Not gblnAlviTroContentverseBuild Then
                MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your product licensing.  For technical support, please contact Cytemex at support@vendor.example or (555) 010-0100." & vbCrLf & vbCrLf & "Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT)
            Else
                MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your product licensing.  For technical support, please contact Alvitro at support@partner.example or 1-800-555-0100." & vbCrLf & vbCrLf & "Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT)
            End If

        Else
            MsgBox("Unable to start " & gstrPRODUCT_NAME_FOXTROT & ".  There may be a problem with your licensing server ('" & mobjWorkstation.LicenseSvrPath & "').  For technical support, please contact your Foxtrot Administrator and report the following error code:" & vbCrLf & vbCrLf & "Error No:  ES100", MsgBoxStyle.Critical, gstrPRODUCT_NAME_FOXTROT)
        End If

        ' Clearing the flag makes the check right after MkDir skip GoTo 100, so control falls out
        ' of the failure branch to LicenseExit with gblnLicensed still False.
        blnCreateLicDir = False
        ' Resumes at the statement after the MkDir that failed, which is that flag check.
        Resume Next

' General handler for the main body: the error is traced and printed, then execution continues
' with the next statement instead of ending the function.
ErrorHandler:  '   Local Error Handler

        ' Err.Number and Err.Description are copied before the trace and print calls, which could
        ' change the Err object.
        Dim intErr As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then _
            mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErr, strErrDesc)

        ' Execution continues right after the statement that failed. For example, if CInt rejects
        ' strSemNum, mintSemNum keeps its earlier value while gblnLicensed has already been set to
        ' True.
        Resume Next

    End Function

#End Region 'Comment: End Foxtrot Session specific [Functions/Subs]

End Class
