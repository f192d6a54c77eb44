Option Explicit On
Option Strict On

Imports FOXCOLL
Imports FOXDiag
Imports FOXEnum.modEnum
Imports FOXTImer
Imports FOXWin32
Imports FOXWin32API
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Imports FOXClientLicense.modLicense
Imports FOXClientLicense.modLicenseActivation
Imports FOXClientLicense.modLicenseConstants

Partial Public Class CLicenseActivationHelper

#Region " Public Functions "

    ''' <summary>
    ''' Runs the startup licence check for the folder in strLicensePath and returns True when
    ''' startup may go on. Reasons for stopping are reported through the two ByRef arguments: text
    ''' is appended to strSplashScreenMessage, and venmStartupStep is set to enmStep_Exit, or to
    ''' enmStep_BroadcastMsg when a broadcast message is shown. The local file is read first. When
    ''' it holds a product key, the server is consulted and the file is brought into line with it.
    ''' When the server cannot be reached, the offline check decides. Several server failures, such
    ''' as error 1000, only log and leave the result True.
    ''' </summary>
    Public Function VerifyLicense(ByVal strLicensePath As String, _
                                  ByVal blnShowBroadcastMessage As Boolean, _
                                  ByRef strSplashScreenMessage As String, _
                                  ByRef venmStartupStep As FOXEnum.menmStartupStep) As Boolean

        ' Starts as the default cursor, so the restore at the end has a value even if an error is
        ' raised before the current cursor is saved a few lines below.
        Dim objPrevCursor As Cursor = Cursors.Default
        Dim objPPLicHelper As CProtPlusLicenseHelper
        Dim lngErrNum As Integer
        Dim objLicActivationHelper As CLicenseActivationHelper
        ' Filled by QueryLicensePoolInfoByMachine. Its counts and site flags are compared field by
        ' field with the file, and its infoError number picks the failure branch when the query
        ' returns False.
        Dim uPoolInfo As LicensePoolInfo
        Dim objProductKeyInfo As CProductKeyInfo
        Dim uErrorInfo As ErrorInfo
        ' Holds the result of CheckMissingLicPoolProperty. It is read only after a pool query has
        ' failed with error 20.
        Dim genmLPError As FOXEnum.genmLicensePoolError
        Dim strLastCheckedPath As String = String.Empty
        Dim lngActivationError As Integer
        Dim strActivationErrorDesc As String = String.Empty
        ' False on entry to the loop. It is set True after the first pass that finds no product
        ' key, so a second pass that still finds none stops with an activation message instead of
        ' going round again.
        Dim blnPPLLoaded As Boolean
        Dim uProdInfo As ProductInfo
        ' Set in many branches, but copied into the function result only once, after the loop, so
        ' every Exit Do path returns through the same final assignment and cleanup.
        Dim blnVerifyLicReturn As Boolean
        Dim lngPKErrNum As Integer
        Dim strPKErrDesc As String = String.Empty
        Dim objCurrentVerInfo As CVersionInfo
        Dim objLastSoftwareVerInfo As CVersionInfo
        ' Set by IsSoftwareVersionAllowed. Only the too-new and not-supported values produce
        ' splash text below, so any other failing value returns False with no message from this
        ' method.
        Dim genmProdVerAllowed As FOXEnum.genmIsSoftwareVersionAllowed_Result
        ' Receives a licence-file path from CheckVirtualStoreForelicenseFile. It stays empty and
        ' unused unless that call returns True.
        Dim strLfVirtualPath As String = String.Empty
        Dim uServerTimeInfo As ServerTimeInfo
        ' Keeps the path exactly as passed in, because strLicensePath can be replaced by a
        ' virtual-store path on the first pass, and IsActivatedBotflowLicensing is given both the
        ' original and the current path.
        Dim strOrgLicensePath As String = String.Empty
        Dim lngErrorNumber As Integer
        Dim strErrorDesc As String

        ' Any runtime error jumps to ErrorHandler, which logs it and resumes at the next
        ' statement. The method therefore keeps going after a failing step and still reaches the
        ' final assignment and cleanup.
        On Error GoTo ErrorHandler

        ' The incoming values are traced before any of them can change, so the log shows the
        ' caller's path and startup step even when the path is later swapped for a virtual-store
        ' copy.
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.enmColorDefault, -1)
            '-- Diag All incoming parameters for this...
            '   Note: It is imperative that the NAME of the parameter matches the incoming Parameter name exactly. --
            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Incoming: strLicensePath(" & strLicensePath & "), blnShowBroadcastMessage(" & CType(blnShowBroadcastMessage, String) & "), venmStartupStep(" & venmStartupStep.ToString() & ")", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
        End If

        ' Must be taken before the loop, because the loop is where strLicensePath can be
        ' overwritten.
        strOrgLicensePath = strLicensePath
        ' Default result. Failure branches set it False explicitly. Branches that only log, such
        ' as an empty MachineName, UpdateLicense error 1000 or a pool query error 1000, leave it
        ' True, so startup continues.
        blnVerifyLicReturn = True

        ' The caller's cursor is saved here and put back after the loop. The wait cursor covers
        ' the file and network calls in between, apart from short resets before message events.
        objPrevCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' One file helper serves the whole method. It reads the file, holds the parsed values that
        ' every later test reads, and performs each update and backup. It is given the same Win32,
        ' activation and diagnostics objects that this class holds.
        objPPLicHelper = New CProtPlusLicenseHelper
        objPPLicHelper.FTWin32Helper = mobjFTWin32Helper
        objPPLicHelper.LicenseActivation = mobjLicenseActivation
        objPPLicHelper.Diag = mobjDiag

        ' Created before any server call so that IsActivatedBotflowLicensing and
        ' QueryProductKeyInfo have an object to fill. Its edition, trial, disabled and version
        ' fields drive all the later online checks.
        objProductKeyInfo = New CProductKeyInfo
        objProductKeyInfo.Diag = mobjDiag

        ' CheckLicenseFile reports a failure code in lngErrNum and, for code 1001, an activation
        ' error number and its text. Every failing branch below posts the invalid-licence warning,
        ' appends a reason and sets the step to Exit. The last Else covers every code other than
        ' 1001, 1000 and 15.
        If (objPPLicHelper.CheckLicenseFile(strLicensePath, lngErrNum, lngActivationError, strActivationErrorDesc) = False) Then
            '-- Failed to verify license file.  Show error message and exit...
            '   1000 Could not locate License Engine.dll.
            '   1001 Could not initialize license with path.
            If (lngErrNum = 1001) Then
                'Warning:  Verification Errors --
                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                'Licensing Errors...
                AppendMsg(strSplashScreenMessage, "License Error occurred." & vbNewLine & vbNewLine & "Error: " & CType(lngActivationError, String) & vbNewLine & "Description: '" & strActivationErrorDesc & "'")
                ' Example: CheckLicenseFile fails with lngErrNum 1001 and lngActivationError 5.
                ' The splash text gains the warning, then a licence-error block showing 5 and the
                ' description, and startup is told to exit.
                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
            ElseIf (lngErrNum = 1000) Then
                ' Code 1000 is the library-load failure. The splash text then asks for support
                ' rather than pointing at the path.
                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                ' The global build flag only chooses which of two support-contact texts is
                ' appended. Both branches set the same Exit step.
                If Not gblnAlviTroContentverseBuild Then
                    AppendMsg(strSplashScreenMessage, "Invalid Licensing Library." & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                Else
                    AppendMsg(strSplashScreenMessage, "Invalid Licensing Library." & vbNewLine & vbNewLine & "For technical support, please contact Alvitro at support@partnerdesk.example or 1-800-555-0165.")
                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                End If
            ElseIf (lngErrNum = 15) Then
                '-- Could not open license file -> wrong path.
                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                ' Code 15 is treated as a file that could not be opened, so the message points at
                ' the configured path and echoes it back.
                AppendMsg(strSplashScreenMessage, "Please check the License Path in the 'Configure' view of the Foxtrot Administrator." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
            Else
                '-- Must NOT have read/write permissions for directory.
                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                ' Every code not handled above lands here and is reported as a folder permission
                ' problem, with the path shown.
                AppendMsg(strSplashScreenMessage, "Please make sure you have READ and WRITE permissions for the License Path folder." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
            End If
            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CheckLicenseFile -> Returned FALSE -> Error: " & CType(lngErrNum, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
            ' Because the file check failed, the Else that holds the loop is skipped entirely.
            ' Control goes straight to the cleanup, which returns False.
            blnVerifyLicReturn = False
        Else
            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "CheckLicenseFile -> Returned TRUE -> Verified Full Access to License", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
            ' The loop has no condition and ends only at an Exit Do. It repeats in one case only.
            ' Pass 1 reads an empty key, checks the backup and the virtual store, sets
            ' blnPPLLoaded and goes round. Pass 2 rereads the file. If the key is still empty, it
            ' gives the activation message and returns False. If a key is now present, it runs the
            ' server checks.
            Do
                ' The file is reread on each pass, so a path changed on pass 1 is the one read on
                ' pass 2. A read failure ends the loop with False and a message asking for a valid
                ' licence path.
                If (objPPLicHelper.QueryLicenseFile(strLicensePath, "FTSuite.lf") = False) Then
                    'Failed to read properties of License...
                    AppendMsg(strSplashScreenMessage, "Please use the Foxtrot Administrator to specify a 'License Path' with a valid license file." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                    blnVerifyLicReturn = False
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryLicenseFile() -> Returned FALSE -> FAILED to read properties of License -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                    Exit Do
                Else
                    '-- License file was SUCCESSFULLY loaded
                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryLicenseFile() -> Returned TRUE -> SUCCESSFULLY read properties of License.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                    ' An empty key means the file has never been activated. A nonempty key sends
                    ' the method to the activation and server checks in the Else further down.
                    If (objPPLicHelper.ProductKey = "") Then
                        'Product Key not yet activated...
                        If (blnPPLLoaded = False) Then
                            '-- Preliminary license...  check backup lic file...
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> The call to objPPLicHelper.CheckBackupLicFile_NoInternet >>>>", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                            ' Runs before the unactivated-file test below, which then reads the
                            ' helper's flags. The return value of this call is not examined here.
                            objPPLicHelper.CheckBackupLicFile_NoInternet()
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "<<<< After The call to objPPLicHelper.CheckBackupLicFile_NoInternet Before check for Virgin license File <<<<", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                            ' Matches a file that sits in a restricted Windows folder and still
                            ' holds only default values: not activated, not manual, key not
                            ' enabled, no domain or machine name, no enterprise mode, zero suite
                            ' and FTX counts, and trial set. Only then is a virtual-store copy
                            ' looked for. Any one nondefault value skips the lookup and leaves the
                            ' path unchanged.
                            If (mobjFTWin32Helper.IsInWindowsRestrictedFolder(strLicensePath) = True _
                                AndAlso objPPLicHelper.LicFileActivated = False _
                                AndAlso objPPLicHelper.ManualActivation = False _
                                AndAlso objPPLicHelper.ProductKeyEnabled = False _
                                AndAlso objPPLicHelper.DomainName = "" _
                                AndAlso objPPLicHelper.MachineName = "" _
                                AndAlso objPPLicHelper.EnterpriseLicenseMode = False _
                                AndAlso objPPLicHelper.SuiteLicenseCount = 0 _
                                AndAlso objPPLicHelper.FTXLicenseCount = 0 _
                                AndAlso objPPLicHelper.TrialLicense = True) Then
                                ' Both trace lines are written under one guard. The first line
                                ' names a fixed folder in its text, not the path actually being
                                ' checked.
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The license file in C:\Program Files (x86)\Foxtrot Suite is a unactivated Temp virgin file", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorWarning, True, False, -1)
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef -> the call to CheckVirtualStoreForelicenseFile >>>>>", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                End If
                                ' When a virtual-store copy is found, its path replaces
                                ' strLicensePath for every later read, write and message in this
                                ' call. The two fields keep it for the rest of the class. If no
                                ' copy is found, nothing changes.
                                If (mobjFTWin32Helper.CheckVirtualStoreForelicenseFile(strLfVirtualPath) = True) Then
                                    strLicensePath = strLfVirtualPath
                                    mblnIsLfFileInVirtualStore = True
                                    mstrLfFileVirtualPath = strLfVirtualPath
                                End If
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Aft -> the call to CheckVirtualStoreForelicenseFile <<<<<", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                            End If
                            ' Marks the single retry as used. This branch has no Exit Do, so the
                            ' loop goes round and pass 2 rereads the file.
                            blnPPLLoaded = True
                        Else
                            ' Second pass with still no key: no further lookup is tried, and
                            ' startup is told to exit with False.
                            AppendMsg(strSplashScreenMessage, "Please use the Foxtrot Administrator to activate your licenses.")
                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                            blnVerifyLicReturn = False
                            Exit Do
                        End If
                    Else
                        'Last Modified...
                        ProductKey = objPPLicHelper.ProductKey
                        ' Reached only with a nonempty key, so here the LicFileActivated flag
                        ' decides. False means the file still needs activation, and the method
                        ' stops without contacting the server.
                        If (objPPLicHelper.ProductKey = "" OrElse objPPLicHelper.LicFileActivated = False) Then
                            '-- Not activated, license should have activation key...
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                If (objPPLicHelper.ProductKey = "") Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "NO Product Key -> License must be activated.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                Else
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "LicFileActivated flag = FALSE -> License must be activated.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                End If
                            End If
                            'Warning:  Verification Errors --
                            PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                            'Licensing Errors...
                            AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                            ' Startup stops here, and the Exit Do at the end of this Else ends the
                            ' loop.
                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                            blnVerifyLicReturn = False
                        Else
                            '-- Check PK for expiration.
                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key EXISTS -> License has been activated -> ProductKey = " & objPPLicHelper.ProductKey, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)

                            '-- Create Activation Helper object, verify Product Key in License Pool on Server.
                            objLicActivationHelper = New CLicenseActivationHelper
                            ' A second instance of this class is built only to supply DomainName
                            ' and MachineName for the licence path. They are read after
                            ' LicensePath is set, and every later server call in this method takes
                            ' them from this object.
                            With objLicActivationHelper
                                .FTWin32Helper = mobjFTWin32Helper
                                .Diag = mobjDiag
                                ' At this point the path may already be the virtual-store copy
                                ' chosen on the first pass.
                                .LicensePath = strLicensePath      '-- We want to store the license path in the activation helper from the main startup.
                                '-- Obtain Machine name.
                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Obtain DomainName and MachineName of License Server at: '" & strLicensePath & "' -> DomainName='" & .DomainName & "' -> MachineName='" & .MachineName & "'", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                ' Without a machine name, no server or offline check runs at all.
                                ' The result keeps its True default, and the loop ends at the Exit
                                ' Do further down.
                                If (.MachineName = "") Then
                                    '4-8-2015 TFS 91054 foxrel-25700
                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FAILED to obtain MachineName of License Server -> Return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                Else
                                    '-- Must make sure that IF the Product Key passed in is a BOTFLOW key...
                                    '   Call versions of various functions that are specifically called for BOTFLOW licensing.
                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Bef Call IsActivatedBotflowLicensing( Key -> " & ProductKey & " objProductkeyInfo, objPPLicHelper, strLicensePathNotVirtual -> " & strOrgLicensePath & ", Domainname -> " & .DomainName & ", Machinename -> " & .MachineName & ", venmStartupStep(" & venmStartupStep.ToString() & ")", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                    ' First check once a key is found. When it returns True, the
                                    ' online path below runs with the key information it filled
                                    ' in. When it returns False, control goes to the Else further
                                    ' down, which either stops when mblnBotflowLicense is set or
                                    ' checks reachability and queries the key itself. Both the
                                    ' original and the current path are passed, together with the
                                    ' splash text and step it may update.
                                    If (IsActivatedBotflowLicensing(ProductKey, objProductKeyInfo, objPPLicHelper, strOrgLicensePath, .DomainName, .MachineName, strSplashScreenMessage, venmStartupStep, strLicensePath) = True) Then
                                        'Success -> objProductKeyInfo contains info about Product Key.
                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsBotflowLiceneing() -> Returned TRUE -> SUCCESSFULLY retrieved info about Product Key.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                        '6-4-2014 TFS 66347 foxrel-23961
                                        '- Check validity here when there is a file change.
                                        UpdateLastContactDate(strLicensePath, objPPLicHelper.ProductKey)

                                        ' The file stores whether offline use is prevented, and
                                        ' the edition feature stores whether it is allowed, so the
                                        ' two should be opposite. Equal values mean the file is
                                        ' stale. Example: the feature is True and
                                        ' PreventOfflineUse is True; they are equal, so the file
                                        ' gets Not True, which is False. The contact date was
                                        ' stamped by the call just above.
                                        If (objPPLicHelper.PreventOfflineUse = CBool(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmAllowOfflineLicensing).Value)) Then _
                                            objPPLicHelper.UpdateLicFile_PreventOfflineUse(strLicensePath, Not CBool(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmAllowOfflineLicensing).Value))

                                        ' A fresh object is passed to IsSoftwareVersionAllowed so
                                        ' it can report the last version this key may run. Its
                                        ' text is used in the too-new message.
                                        objLastSoftwareVerInfo = New CVersionInfo
                                        objLastSoftwareVerInfo.Diag = mobjDiag

                                        ' A False result fails startup whatever genmProdVerAllowed
                                        ' holds. The Select below only chooses the text, and this
                                        ' path uses the same text for every product.
                                        If (IsSoftwareVersionAllowed(objProductKeyInfo, objCurrentVerInfo, objLastSoftwareVerInfo, genmProdVerAllowed) = False) Then
                                            'VERSION OVERRUN
                                            '-- Check permanent support expiration.
                                            Select Case genmProdVerAllowed
                                                ' Too new: this build is later than the key's update
                                                ' period allows, and the message names the last
                                                ' allowed version from objLastSoftwareVerInfo.
                                                Case FOXEnum.genmIsSoftwareVersionAllowed_Result.enmResultVersionTooNew
                                                    AppendMsg(strSplashScreenMessage, "Unauthorized Version." & vbNewLine & vbNewLine & "This version was released after your Software Updates ended." & vbNewLine & vbNewLine & "The last version you are authorized to use is: " & GetLastSoftwareVersionAllowedText(objLastSoftwareVerInfo))
                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                ' Not supported: this build is too old for the key.
                                                ' The message names the running version.
                                                Case FOXEnum.genmIsSoftwareVersionAllowed_Result.enmResultVersionNotSupported
                                                    AppendMsg(strSplashScreenMessage, "Unsupported Version." & vbNewLine & "This version is no longer supported:  " & GetCurrentVersionAsText(objCurrentVerInfo))
                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                            End Select
                                            ' The trace names the running version from the class's
                                            ' three version fields, not the server's values.
                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsSoftwareVersionAllowed() -> Returned False -> Product Key is NOT allowed to run this Software Release Version -> v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                            blnVerifyLicReturn = False
                                        Else

                                            '-- Product Key has NOT been disabled. Check 'v' version on license server.
                                            '   If the current running 'v' version is higher than the Product Key's 'v' version on the Server,
                                            '   then UPDATE the Product Key's version on the License Server to the current running version of this FTSuite.
                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before call to CompareVersion() -> ProductKey = " & objPPLicHelper.ProductKey & " -> FTSuite Version on Server = " & objProductKeyInfo.VerMajor & "." & objProductKeyInfo.VerMinor & "." & objProductKeyInfo.VerRevision & " -> Running Version = " & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                            ' enmFirstVersionLowerThanSecond asks whether the
                                            ' server's recorded version for the key is below the
                                            ' running one. Example: the server has 3.1.0 and 3.2.0
                                            ' is running, which gives True, so the server is told
                                            ' 3.2.0. With the server at 3.2.0 and 3.1.0 running,
                                            ' the result is False and the server is left alone.
                                            ' The result of SetFTSuiteVersion is not checked.
                                            If (mobjFTWin32Helper.CompareVersion(objProductKeyInfo.VerMajor, objProductKeyInfo.VerMinor, objProductKeyInfo.VerRevision, FOXEnum.genmVersionComparison.enmFirstVersionLowerThanSecond, mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision) = True) Then
                                                With mobjLicenseActivation
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Update the FTSuite Version on the Activation Server -> Bef call to SetFTSuiteVersion()", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    ' Each call sets its own limit: five seconds for
                                                    ' this version update, ten seconds for the pool and
                                                    ' licence calls below, so none of them depends on
                                                    ' what the previous call left.
                                                    .Timeout = 5000
                                                    .SetFTSuiteVersion(objPPLicHelper.ProductKey, mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision, uErrorInfo)
                                                End With
                                            Else
                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Leave the FTSuite Version on the Activation Server ALONE.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                            End If

                                            '4-30-2014 TFS 57702 foxrel-22586
                                            'Check if our Teamwork client is in right version by Calling API from Teamwork.
                                            '- Calls API from Teamwork to check version.
                                            '- Moved outside of License Server 'ELSE statement (test) b/c API needs to be called MULTIPLE times.
                                            CheckProductVersionUpdate(True, uProdInfo, False)

                                            '-- !!! TEMP UPDATE LICENSE FILE LastChecked DATE ONLY -> LC WILL ONLY USE THIS DATE FROM THE LICENSE FILE when LicFileActivated = 0
                                            '   IF ProductKey EXISTS, then set the Last Checked Date in the Activation Server database to NULL...
                                            '   Date LC was successfully activated...
                                            If (objPPLicHelper.LastChecked = "") Then
                                                ' FinishPath joins the folder and the file name.
                                                ' LastChecked is written only when the file has no
                                                ' value yet, and this update receives the full file
                                                ' path rather than the folder given to the other
                                                ' updates.
                                                strLastCheckedPath = mobjFTWin32Helper.FinishPath(strLicensePath, "FTSuite.lf")
                                                objPPLicHelper.UpdateLicFile_LastChecked(strLastCheckedPath, True, "")
                                            End If
                                            'NOTE:  6-21-2012  Broadcast message will be HANDLED with FOXtrotX LicenseServer...

                                            If blnShowBroadcastMessage Then
                                                ' HandleShowBroadcastMessage decides whether the
                                                ' key's message should be shown. When it should, the
                                                ' step becomes BroadcastMsg instead of Exit, and the
                                                ' result is not changed.
                                                If (HandleShowBroadcastMessage(objProductKeyInfo) = True) Then
                                                    Dim myBCstrMsg As String = objProductKeyInfo.BroadcastMsg
                                                    ' The two Replace calls turn the lowercase and
                                                    ' uppercase spellings of the break marker into line
                                                    ' breaks. Replace compares case-sensitively by
                                                    ' default, so a marker in mixed case is left as it
                                                    ' is.
                                                    myBCstrMsg = Replace(myBCstrMsg, "[break]", vbNewLine)
                                                    myBCstrMsg = Replace(myBCstrMsg, "[BREAK]", vbNewLine)
                                                    AppendMsg(strSplashScreenMessage, myBCstrMsg)
                                                    ' This step can be overwritten by a later Exit step
                                                    ' if a check below fails.
                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_BroadcastMsg
                                                End If
                                            Else
                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SKIPPING check for broadcasted messages.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                            End If

                                            '-- Populate new Edition object...
                                            mobjEdition.Copy(objProductKeyInfo.Edition)

                                            ' The edition is copied into the class field before
                                            ' the event is raised, so handlers see the edition the
                                            ' server just returned rather than an earlier one.
                                            RaiseEvent AftObtainingEditionInfo(mobjEdition)

                                            'TFS 16906 foxrel-10458 Block all other actions if Reg Lic curr rev is EXPIRED or DISABLED...
                                            'NOTE: Edition object retrieved from License Server is intelligent, so this should work...
                                            If (CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFT_ER_F_DOCS_PERMIT_TO_REVIEW_DOCS_AND_DATA_FT_ER_R_REVIEW_DOCS_AND_INDEXING_DATA).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureNotPermitted) Then
                                                ' On this path the ER review permission blocks
                                                ' startup whatever the current product is. On the
                                                ' other path a feature chosen by the current product
                                                ' is checked.
                                                AppendMsg(strSplashScreenMessage, mobjEdition.GetBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.enmBF_ER, ""))
                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                blnVerifyLicReturn = False
                                            Else

                                                '-- Update (or add) TempLicense flag in License file if it has been updated on server...
                                                '   Do not check Activated flag, not returning it for security purposes.
                                                TrialDaysRemaining = objProductKeyInfo.TrialRemaining
                                                ' The class's trial properties are set from the
                                                ' server first. The file is rewritten only when its
                                                ' trial flag or remaining days differ, and a backup
                                                ' follows. Example: the file says 10 days and the
                                                ' server says 7, so the file is rewritten with 7 and
                                                ' backed up.
                                                TrialMode = objProductKeyInfo.Trial
                                                If (objPPLicHelper.TrialLicense <> objProductKeyInfo.Trial _
                                                    OrElse objPPLicHelper.RemainingTrialDays <> objProductKeyInfo.TrialRemaining) Then
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                                        If (objPPLicHelper.TrialLicense <> objProductKeyInfo.Trial) Then
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "TempFlag does NOT match -> Current TempFlag = " & CType(objPPLicHelper.TrialLicense, String) & "; License Server TempFlag = " & CType(objProductKeyInfo.Trial, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        End If
                                                        If (objPPLicHelper.RemainingTrialDays <> objProductKeyInfo.TrialRemaining) Then
                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RemainingTempDays does NOT match -> Current RemainingTempDays = " & CType(objPPLicHelper.RemainingTrialDays, String) & "; License Server RemainingTempDays = " & CType(objProductKeyInfo.TrialRemaining, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        End If
                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    End If
                                                    '-- Update Activation server properties in License File, then make a Backup copy...
                                                    objPPLicHelper.UpdateLicFile_TrialLicense(strLicensePath, objProductKeyInfo.Trial, objProductKeyInfo.TrialRemaining)
                                                    objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                End If

                                                '-- Now check if license is DISABLED...
                                                If (objProductKeyInfo.Disabled = True) Then
                                                    'Disabled...
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key has been DISABLED!", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    ' The server says the key is disabled but the file
                                                    ' still says enabled. The file is set to disabled
                                                    ' and backed up before the failure message, so it
                                                    ' agrees with the server even though startup stops.
                                                    If (objPPLicHelper.ProductKeyEnabled = True) Then
                                                        '-- Update Additional activation properties in License File, then make a Backup copy...
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & CType(objPPLicHelper.ProductKeyEnabled, String) & "; License Server Disabled Flag = " & CType(objProductKeyInfo.Disabled, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        ' Written before the message so that a later offline
                                                        ' start also sees the key as disabled.
                                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, False)
                                                        objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                    End If
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "INVALID License (DISABLED Product Key) -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                    AppendMsg(strSplashScreenMessage, "Your Product Key, " & objPPLicHelper.ProductKey & ", has been disabled." & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                    blnVerifyLicReturn = False
                                                Else
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key is ENABLED.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    ' The reverse case: the server has the key enabled
                                                    ' but the file says disabled, so the file is
                                                    ' re-enabled and backed up, and startup continues.
                                                    If (objPPLicHelper.ProductKeyEnabled = False) Then
                                                        '-- Update Additional activation properties in License File, then make a Backup copy...
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & CType(objPPLicHelper.ProductKeyEnabled, String) & "; License Server Disabled Flag = " & CType(objProductKeyInfo.Disabled, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, True)
                                                        objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                    End If

                                                    '7-16-2013 TFS #:  38028  Work Item #:  foxrel-21473
                                                    '- Check the activation method...  If MANUAL -> update License Server.
                                                    If (objPPLicHelper.ManualActivation = True) Then
                                                        '*** This will UPDATE the License Pool with the current activated (licensed) status of the Product Key...
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The License was MANUALLY activated -> BEFORE calling UpdateLicense().", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        With mobjLicenseActivation
                                                            .Timeout = 10000
                                                            ' Manually activated keys report their pool state
                                                            ' with UpdateLicense. On success the file's
                                                            ' activation method is switched to automatic and
                                                            ' backed up, so later starts take the pool-query
                                                            ' branch instead. Error 20 fails startup, while 1000
                                                            ' and any other code only log and leave the result
                                                            ' True.
                                                            If (.UpdateLicense(uErrorInfo, objPPLicHelper.ProductKey, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, objPPLicHelper.SuiteLicenseCount, strLicensePath, objPPLicHelper.EnterpriseLicenseMode, objProductKeyInfo.Activated) = True) Then
                                                                'Success -> Update LIC File flag and exit.
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to UpdateLicense() -> Returned TRUE -> SUCCESSFULLY updated License Pool -> Update License flag to AUTO.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' False here means automatic activation, which is
                                                                ' what steers the next start to
                                                                ' QueryLicensePoolInfoByMachine.
                                                                objPPLicHelper.UpdateLicFile_ActivationMethod(strLicensePath, False)
                                                                objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                            Else
                                                                '-- FAILED to update License Pool -> Notify USER.
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to UpdateLicense() -> Returned FALSE -> Error: " & CType(uErrorInfo.Number, String) & "; Err Desc: " & uErrorInfo.Description, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' Error 20 is the only UpdateLicense failure that
                                                                ' stops startup on this path.
                                                                If (uErrorInfo.Number = 20) Then
                                                                    'Failure -> INVALID -> Exit and return False.
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "License Pool was NOT found -> INVALID License. Exit and return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    AppendMsg(strSplashScreenMessage, "Warning:  Could not locate a valid license pool for this server." & vbNewLine & "Error:  " & CType(uErrorInfo.Number, String) & vbNewLine & vbNewLine & "Please reactivate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    blnVerifyLicReturn = False
                                                                ElseIf (uErrorInfo.Number = 1000) Then
                                                                    'Failed to communicate with License Server -> Exit and return TRUE
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Failed to communicate with License Server -> Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                Else
                                                                    'Some other ERROR...  just exit and return true.
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Unhandled License Error -> Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                End If
                                                            End If
                                                        End With
                                                    Else
                                                        '*** Product Key activated automatically -> get License Pool information -> update License file accordingly.
                                                        '   Query for License Pool.  Add License Pool information if successful. 3-31-04
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "License was AUTOMATICALLY (internet) activated. BEFORE calling QueryLicensePoolInfoByMachine().", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        With mobjLicenseActivation
                                                            .Timeout = 10000
                                                            ' The pool is looked up by domain, machine and key,
                                                            ' together with the file helper's own LicensePath
                                                            ' rather than strLicensePath.
                                                            If (.QueryLicensePoolInfoByMachine(uPoolInfo, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, objPPLicHelper.ProductKey, objPPLicHelper.LicensePath) = True) Then
                                                                'Success -> uPoolInfo contains info about License Pool.
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to QueryLicensePoolInfoByMachine() -> Returned TRUE -> SUCCESSFULLY retrieved License Pool.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' Five values are compared: the suite count, the FTX
                                                                ' count and site flag, and the FoxBot count and site
                                                                ' flag. Any difference enters the block. Inside it,
                                                                ' each field is written only if it differs, and one
                                                                ' backup follows all the writes. Example: the file
                                                                ' has a suite count of 5 and the server 10, with the
                                                                ' rest equal. Only the suite count is written, then
                                                                ' one backup.
                                                                If (objPPLicHelper.SuiteLicenseCount <> uPoolInfo.License _
                                                                    OrElse objPPLicHelper.FTXLicenseCount <> uPoolInfo.FTXLicenses _
                                                                    OrElse objPPLicHelper.FTXSiteLicense <> uPoolInfo.FTXSiteLicense _
                                                                    OrElse objPPLicHelper.FoxBotSiteLicense <> uPoolInfo.FoxBotSiteLicense _
                                                                    OrElse objPPLicHelper.FoxBotLicenseCount <> uPoolInfo.FoxBotLicenses) Then

                                                                    ' Each check repeats its own comparison, so fields
                                                                    ' that already match are not rewritten.
                                                                    If (objPPLicHelper.SuiteLicenseCount <> uPoolInfo.License) Then
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SuiteLicenseCount does NOT match -> Current LicCount = " & CType(objPPLicHelper.SuiteLicenseCount, String) & "; License Server LicCount = " & CType(uPoolInfo.License, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_LicenseCount(strLicensePath, uPoolInfo.License)
                                                                    End If

                                                                    'Added FoxBot COunter
                                                                    If (objPPLicHelper.FoxBotLicenseCount <> uPoolInfo.FoxBotLicenses) Then
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FoxBot LicenseCount does NOT match -> Current FoxBot LicCount = " & CType(objPPLicHelper.FoxBotLicenseCount, String) & ";  License Server LicCount = " & CType(uPoolInfo.FoxBotLicenses, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_FoxBotLicenseCount(strLicensePath, uPoolInfo.FoxBotLicenses)
                                                                    End If

                                                                    If (objPPLicHelper.FoxBotSiteLicense <> uPoolInfo.FoxBotSiteLicense) Then
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FoxBotSiteLicense does NOT match -> Current FoxBotSiteLicense = " & CType(objPPLicHelper.FoxBotSiteLicense, String) & ";  License Server LicCount = " & CType(uPoolInfo.FoxBotSiteLicense, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_FoxBotSiteLicense(strLicensePath, uPoolInfo.FoxBotSiteLicense)
                                                                    End If

                                                                    If (objPPLicHelper.FTXLicenseCount <> uPoolInfo.FTXLicenses) Then
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "LicenseCount does NOT match -> Current LicCount = " & CType(objPPLicHelper.FTXLicenseCount, String) & "; License Server LicCount = " & CType(uPoolInfo.FTXLicenses, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_FTXLicenseCount(strLicensePath, uPoolInfo.FTXLicenses)
                                                                    End If

                                                                    If (objPPLicHelper.FTXSiteLicense <> uPoolInfo.FTXSiteLicense) Then
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FTXSiteLicense does NOT match -> Current FTXSiteLicense = " & CType(objPPLicHelper.FTXSiteLicense, String) & "; License Server LicCount = " & CType(uPoolInfo.FTXSiteLicense, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_FTXSiteLicense(strLicensePath, uPoolInfo.FTXSiteLicense)
                                                                    End If

                                                                    ' One backup covers however many fields were written
                                                                    ' above.
                                                                    objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                End If
                                                                ' A successful pool query sets True explicitly on
                                                                ' this path, even though no earlier step on it set
                                                                ' False.
                                                                blnVerifyLicReturn = True
                                                            Else
                                                                'Failed to retrieve License Pool information...  Exit and return FALSE.
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to QueryLicensePoolInfoByMachine() -> Returned FALSE -> Error: " & CType(uPoolInfo.infoError.Number, String) & "; Err Desc: '" & uPoolInfo.infoError.Description & "'", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' Error 1000 is treated as the server being out of
                                                                ' reach, so the result keeps its True value and the
                                                                ' loop ends normally.
                                                                If (uPoolInfo.infoError.Number = 1000) Then
                                                                    'Failure -> CAN'T REACH SERVER -> Exit and return TRUE.
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ElseIf (uPoolInfo.infoError.Number = 20) Then
                                                                    '-- License Pool not found on server in QueryLicensePoolInfoByMachine()...
                                                                    '-- CheckMissingLicPoolProperty will check if a License Pool exists w/ this MachineName.  If it does,
                                                                    '   then we'll assume it's an exising only missing the ProductKey and we'll return TRUE.
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error 20: License Pool NOT Found", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    ' Set False before the lookup, so every case except
                                                                    ' enmAllPropertiesMatch returns False. Each case
                                                                    ' leaves the loop at once.
                                                                    blnVerifyLicReturn = False
                                                                    ' The returned value picks one of the cases below:
                                                                    ' two key-in-use errors, a wrong path, a full match,
                                                                    ' or anything else.
                                                                    genmLPError = CheckMissingLicPoolProperty(objPPLicHelper.ProductKey, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, strLicensePath)
                                                                    Select Case genmLPError
                                                                        Case FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty, String) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                            Exit Do
                                                                        Case FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer, String) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                            Exit Do
                                                                        Case FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            AppendMsg(strSplashScreenMessage, "The license path is configured incorrectly." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect, String) & vbNewLine & vbNewLine & "Please verify the license path in the 'Configure' view of the Foxtrot Administrator.")
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                            Exit Do
                                                                        ' A full match means the pool exists as expected
                                                                        ' despite error 20.
                                                                        Case FOXEnum.genmLicensePoolError.enmAllPropertiesMatch
                                                                            '-- (Bad way of handling it) Odd coincidence -> Product Key MAY have been deleted
                                                                            '   from PK table, bypassing the check in QueryPK_Info.  If we return False here,
                                                                            '   then LC may return TRUE if the QueryLicensePoolInfo is able to communicate
                                                                            '   with the Server.  See CatchLic Bug #1881...
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryLicensePoolInfoByMachine() returned Error -> But CheckMissingLicPoolProperty() returned a MATCHING License Pool -> Return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            ' Overrides the False set before the lookup and lets
                                                                            ' startup continue.
                                                                            blnVerifyLicReturn = True
                                                                            Exit Do
                                                                        ' In this branch infoError.Number is always 20, so
                                                                        ' the message always shows Error: 20.
                                                                        Case Else
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Could NOT verify License Error -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            'Licensing Errors...
                                                                            AppendMsg(strSplashScreenMessage, "Warning:  Invalid License." & vbNewLine & "Error:  " & uPoolInfo.infoError.Number & vbNewLine & vbNewLine & "Please reactivate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                            Exit Do
                                                                    End Select
                                                                Else
                                                                    'Exit and return FALSE
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    ' Reached for any pool error other than 1000 and 20.
                                                                    ' The server's description is shown with the path.
                                                                    AppendMsg(strSplashScreenMessage, "License Error:  " & CType(uPoolInfo.infoError.Number, String) & vbNewLine & "Details:  " & uPoolInfo.infoError.Description & vbNewLine & "License Path:  " & strLicensePath & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    blnVerifyLicReturn = False
                                                                    Exit Do
                                                                End If
                                                            End If
                                                        End With
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        '-- Assume a Registered User is NOT logged into Windows...
                                        '   Verify Trial Product Key here or return True...
                                        If (mblnBotflowLicense = True) Then
                                            '-- Not meant to be valid license -> return false from VerifyLicense().
                                            blnVerifyLicReturn = False
                                            ' No splash text is added in this method for this
                                            ' case. The result is False and the loop ends.
                                            Exit Do
                                        Else
                                            '-- Check if connection to License Activation Server is available.  If not...  TRUE.
                                            If (mobjLicenseActivation.IsActivationServerReachable() = False) Then
                                                ' Reachability is tested before the key query, so an
                                                ' offline machine never waits for the query's
                                                ' ten-second limit.
                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsActivationServerReachable() -> Returned FALSE. No Internet Connection OR Activation Server URL is NOT available.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                ' The offline message event is raised before the
                                                ' offline check runs. The trial mode is then taken
                                                ' from the file, because no server value is
                                                ' available.
                                                RaiseEvent ShowOfflineMsg()

                                                'TFS 40011 (rel-27763)
                                                mblnTrialMode = objPPLicHelper.TrialLicense
                                                ' Inside the outer With, .DomainName and
                                                ' .MachineName come from objLicActivationHelper.
                                                blnVerifyLicReturn = VerifyLicense_NoInternet(objPPLicHelper, strLicensePath, .DomainName, .MachineName, strSplashScreenMessage, venmStartupStep)
                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "VerifyLicense_NoInternet() -> Returned " & CType(blnVerifyLicReturn, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)

                                                ' Only an offline check that passed goes on to the
                                                ' contact-date and offline-limit steps. A failed
                                                ' check is returned as it is.
                                                If blnVerifyLicReturn Then
                                                    'In 16.4, License Servers return a "Disabled" Field that we use to lock the product (if set to "Disabled = True", the PK itself is explicitly disabled on the server)
                                                    'We need to check at this point if the offline license has been switched from a trial to a normal license

                                                    If (objPPLicHelper.TrialLicense = False AndAlso objPPLicHelper.ManualActivation = True) Then

                                                        ' AndAlso binds tighter than OrElse, so this reads
                                                        ' as two triples joined by OrElse: 0/0/0 or
                                                        ' 1/1/1900. Either one means no contact date was
                                                        ' ever recorded, and only a non-trial, manually
                                                        ' activated file is tested. Example: month 1, day 1,
                                                        ' year 1900 matches and the date is stamped. Any
                                                        ' other stored date is left alone.
                                                        If objPPLicHelper.LastContactDate_Month = 0 AndAlso objPPLicHelper.LastContactDate_Day = 0 AndAlso objPPLicHelper.LastContactDate_Year = 0 _
                                                        OrElse objPPLicHelper.LastContactDate_Month = 1 AndAlso objPPLicHelper.LastContactDate_Day = 1 AndAlso objPPLicHelper.LastContactDate_Year = 1900 Then ' The last part of the condition supports older vrsion of the configuration

                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The License File is a NON-Trial Full License that was MANUALLY Unlocked and has LastContactDate(" & objPPLicHelper.LastContactDate_Month & "/" & objPPLicHelper.LastContactDate_Day & "/" & objPPLicHelper.LastContactDate_Year & ")", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            ' UpdateLastContactDate checks reachability again
                                                            ' itself. With the server unreachable as just
                                                            ' tested, it falls back to the local PC date. It
                                                            ' writes the file before the offline limit below is
                                                            ' applied.
                                                            UpdateLastContactDate(strLicensePath, objPPLicHelper.ProductKey)

                                                        End If
                                                    End If

                                                    'Day 30+ Offline? Feature Block and Error.
                                                    blnVerifyLicReturn = EnforceOfflineLicenseLimit(objPPLicHelper, strSplashScreenMessage, venmStartupStep)
                                                    ' The result of EnforceOfflineLicenseLimit replaces
                                                    ' the offline result, so a licence past its offline
                                                    ' limit fails even though VerifyLicense_NoInternet
                                                    ' passed.
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "EnforceOfflineLicenseLimit() -> Returned " & CType(blnVerifyLicReturn, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)

                                                End If

                                            Else    '-- END If mobjLicenseActivation.IsActivationServerReachable() = False Then...

                                                ' Inside this With a leading dot means
                                                ' mobjLicenseActivation. That is why the helper's
                                                ' domain and machine names are written out in full
                                                ' in the calls below.
                                                With mobjLicenseActivation
                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsActivationServerReachable() -> Returned TRUE -> Before call to QueryProductKeyInfo() -> ProductKey = " & objPPLicHelper.ProductKey, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                    ' Ten seconds for the key query. The version update
                                                    ' further down lowers it to five, and the pool and
                                                    ' licence calls raise it back to ten.
                                                    .Timeout = 10000
                                                    ' On success objProductKeyInfo is filled and the
                                                    ' online checks follow. On failure lngPKErrNum
                                                    ' chooses between an invalid key and the offline
                                                    ' fallback.
                                                    If (.QueryProductKeyInfo(objPPLicHelper.ProductKey, objProductKeyInfo, lngPKErrNum, strPKErrDesc) = False) Then
                                                        'Did NOT successfully retrieve info about Product Key...
                                                        'Test to see if it's a communication error or a DB error (Product Key has been PURGED)...
                                                        '-- 0   FTSuite Activation license is expired.
                                                        '-- 1   Invalid Product Key - Product Key has been PURGED from the Server database.
                                                        '-- 2   Temp Product Key is expired.
                                                        '-- 3   Product Key is Disabled or License is Expired.
                                                        '-- 4   FTSuite Software Release version was NOT FOUND in FT_SUITE_SW_RELEASE_LIST_tbl.
                                                        '-- 5   FTSuite has detected Broadcast messages to be viewed.
                                                        '-- 6   Communication with License Server has failed.  Raise an error message.
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryProductKeyInfo() -> Returned FALSE -> Error = " & CType(lngPKErrNum, String) & "; Err Desc: " & strPKErrDesc, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        ' Only code 1 stops startup here. Every other code,
                                                        ' including 0 and 2 to 6 in the list above, falls
                                                        ' back to VerifyLicense_NoInternet, whose result
                                                        ' becomes the return value.
                                                        If (lngPKErrNum = 1) Then
                                                            'Token has NOT been Activated or Token has been PURGED from LC_TOKENS table...
                                                            'Critical Error...
                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key is INVALID -> Exit and Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                            If Not gblnAlviTroContentverseBuild Then
                                                                AppendMsg(strSplashScreenMessage, "The Product Key, " & objPPLicHelper.ProductKey & ", is invalid." & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                            Else
                                                                AppendMsg(strSplashScreenMessage, "The Product Key, " & objPPLicHelper.ProductKey & ", is invalid." & vbNewLine & vbNewLine & "For technical support, please contact Alvitro at support@partnerdesk.example or 1-800-555-0165.")
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                            End If
                                                            blnVerifyLicReturn = False
                                                        Else
                                                            '-- Failed to connect to License Server ONLY...
                                                            blnVerifyLicReturn = VerifyLicense_NoInternet(objPPLicHelper, strLicensePath, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, strSplashScreenMessage, venmStartupStep)

                                                            ' This diagnostic block makes a network call only
                                                            ' when tracing is on. Its outcome is logged and
                                                            ' changes nothing else, though it leaves the timeout
                                                            ' at ten seconds.
                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "VerifyLicense_NoInternet() -> Exit and Return " & CType(blnVerifyLicReturn, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' The return value has already been set by the
                                                                ' offline check. Nothing below changes it.
                                                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before Diagnostic call to QueryLicenseServerDateTime()", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                .Timeout = 10000
                                                                uServerTimeInfo = New ServerTimeInfo
                                                                If (.QueryLicenseServerDateTime(uServerTimeInfo) = True) Then
                                                                    '-- SUCCESSFULLY retrieved License Server datetime info.
                                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() SUCCEEDED! -> Date = " & uServerTimeInfo.Month & "/" & uServerTimeInfo.Day & "/" & uServerTimeInfo.Year & " -> Time = " & uServerTimeInfo.Hour & ":" & uServerTimeInfo.Minute & ":" & uServerTimeInfo.Second, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                Else
                                                                    '-- FAILED to get License Server datetime info.
                                                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() FAILED! -> Error=" & CType(uServerTimeInfo.infoError.Number, String) & ": '" & uServerTimeInfo.infoError.Description & "'", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                End If
                                                            End If

                                                        End If

                                                    Else
                                                        'Success -> objProductKeyInfo contains info about Product Key.
                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryProductKeyInfo() -> Returned TRUE -> SUCCESSFULLY retrieved info about Product Key.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                        '6-4-2014 TFS 66347 foxrel-23961
                                                        '- Check validity here when there is a file change.
                                                        UpdateLastContactDate(strLicensePath, objPPLicHelper.ProductKey)

                                                        ' Same rule as on the other path. Example: the
                                                        ' feature is False and PreventOfflineUse is False;
                                                        ' they are equal, so the file gets Not False, which
                                                        ' is True.
                                                        If (objPPLicHelper.PreventOfflineUse = CBool(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmAllowOfflineLicensing).Value)) Then _
                                                            objPPLicHelper.UpdateLicFile_PreventOfflineUse(strLicensePath, Not CBool(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmAllowOfflineLicensing).Value))

                                                        objLastSoftwareVerInfo = New CVersionInfo
                                                        objLastSoftwareVerInfo.Diag = mobjDiag

                                                        ' Same version test as above, but here the messages
                                                        ' also depend on the current product.
                                                        If (IsSoftwareVersionAllowed(objProductKeyInfo, objCurrentVerInfo, objLastSoftwareVerInfo, genmProdVerAllowed) = False) Then
                                                            'VERSION OVERRUN
                                                            '-- Check permanent support expiration.
                                                            Select Case genmProdVerAllowed
                                                                Case FOXEnum.genmIsSoftwareVersionAllowed_Result.enmResultVersionTooNew
                                                                    ' For the ER product only text is appended. Every
                                                                    ' other product first gets the
                                                                    ' ShowUnauthorizedVersionMsg event with both version
                                                                    ' objects, then text.
                                                                    If (mvenmCurrentProduct = FOXEnum.genmProduct.enmFTX_ER) Then
                                                                        AppendMsg(strSplashScreenMessage, "Unauthorized Version." & vbNewLine & vbNewLine & "This version was released after your Software Updates ended." & vbNewLine & vbNewLine & "The last version you are authorized to use is: " & GetLastSoftwareVersionAllowedText(objLastSoftwareVerInfo))
                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    Else
                                                                        ' The cursor is reset before the event so that
                                                                        ' anything it shows is not under the wait cursor.
                                                                        ' The saved cursor is restored again at the end.
                                                                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                                                        RaiseEvent ShowUnauthorizedVersionMsg(objCurrentVerInfo, objLastSoftwareVerInfo)

                                                                        ' Read as (objLastSoftwareVerInfo Is Nothing) =
                                                                        ' True. Without a last-allowed version, the message
                                                                        ' asks for an older install instead of naming one.
                                                                        If (objLastSoftwareVerInfo Is Nothing = True) Then
                                                                            AppendMsg(strSplashScreenMessage, "Unauthorized Version." & vbNewLine & "This version was released after your Software Updates ended." & vbNewLine & vbNewLine & "Please uninstall then install an older version.")
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                        Else
                                                                            AppendMsg(strSplashScreenMessage, "Unauthorized Version." & vbNewLine & "This version was released after your Software Updates ended." & vbNewLine & vbNewLine & "The last version you are authorized to use is: " & GetLastSoftwareVersionAllowedText(objLastSoftwareVerInfo))
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                        End If
                                                                    End If
                                                                Case FOXEnum.genmIsSoftwareVersionAllowed_Result.enmResultVersionNotSupported
                                                                    ' No event is raised for an unsupported version.
                                                                    ' Only the text differs by product.
                                                                    If (mvenmCurrentProduct = FOXEnum.genmProduct.enmFTX_ER) Then
                                                                        AppendMsg(strSplashScreenMessage, "Unsupported Version." & vbNewLine & "This version is no longer supported:  " & GetCurrentVersionAsText(objCurrentVerInfo))
                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    Else
                                                                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                                                        ' Without a current-version object, the message
                                                                        ' leaves out the version number.
                                                                        If (objCurrentVerInfo Is Nothing = True) Then
                                                                            AppendMsg(strSplashScreenMessage, "Unsupported Version." & vbNewLine & "This version is no longer supported.")
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                        Else
                                                                            AppendMsg(strSplashScreenMessage, "Unsupported Version." & vbNewLine & "This version is no longer supported:  " & GetCurrentVersionAsText(objCurrentVerInfo))
                                                                            venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                        End If
                                                                    End If
                                                            End Select
                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "IsSoftwareVersionAllowed() -> Returned False -> Product Key is NOT allowed to run this Software Release Version -> v" & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            blnVerifyLicReturn = False
                                                        Else

                                                            '-- Product Key has NOT been disabled. Check 'v' version on license server.
                                                            '   If the current running 'v' version is higher than the Product Key's 'v' version on the Server,
                                                            '   then UPDATE the Product Key's version on the License Server to the current running version of this FTSuite.
                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Before call to CompareVersion() -> ProductKey = " & objPPLicHelper.ProductKey & " -> FTSuite Version on Server = " & objProductKeyInfo.VerMajor & "." & objProductKeyInfo.VerMinor & "." & objProductKeyInfo.VerRevision & " -> Running Version = " & mintFTSuiteVersionMajor & "." & mintFTSuiteVersionMinor & "." & mintFTSuiteVersionRevision, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            ' Same comparison as above. Example: the server has
                                                            ' 2.0.5 and 2.1.0 is running, which gives True, so
                                                            ' the server is updated. Equal versions give False
                                                            ' and nothing is sent.
                                                            If (mobjFTWin32Helper.CompareVersion(objProductKeyInfo.VerMajor, objProductKeyInfo.VerMinor, objProductKeyInfo.VerRevision, FOXEnum.genmVersionComparison.enmFirstVersionLowerThanSecond, mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision) = True) Then
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Update the FTSuite Version on the Activation Server -> Bef call to SetFTSuiteVersion()", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                ' Five seconds for the version update. The pool and
                                                                ' licence calls below set their own ten seconds.
                                                                .Timeout = 5000
                                                                .SetFTSuiteVersion(objPPLicHelper.ProductKey, mintFTSuiteVersionMajor, mintFTSuiteVersionMinor, mintFTSuiteVersionRevision, uErrorInfo)
                                                            Else
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Leave the FTSuite Version on the Activation Server ALONE.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            End If

                                                            '4-30-2014 TFS 57702 foxrel-22586
                                                            'Check if our Teamwork client is in right version by Calling API from Teamwork.
                                                            '- Calls API from Teamwork to check version.
                                                            If (objProductKeyInfo.Edition.EditionID = 34) Then
                                                                ' Here the product-update check runs only for
                                                                ' edition ID 34, while the other path runs it every
                                                                ' time.
                                                                CheckProductVersionUpdate(True, uProdInfo, False)
                                                            End If

                                                            '-- !!! TEMP UPDATE LICENSE FILE LastChecked DATE ONLY -> LC WILL ONLY USE THIS DATE FROM THE LICENSE FILE when LicFileActivated = 0
                                                            '   IF ProductKey EXISTS, then set the Last Checked Date in the Activation Server database to NULL...
                                                            '   Date LC was successfully activated...
                                                            If (objPPLicHelper.LastChecked = "") Then
                                                                strLastCheckedPath = mobjFTWin32Helper.FinishPath(strLicensePath, "FTSuite.lf")
                                                                objPPLicHelper.UpdateLicFile_LastChecked(strLastCheckedPath, True, "")
                                                            End If
                                                            ' Broadcast handling matches the other path: both
                                                            ' break-marker spellings are converted and the step
                                                            ' becomes BroadcastMsg.
                                                            If blnShowBroadcastMessage Then
                                                                If (HandleShowBroadcastMessage(objProductKeyInfo) = True) Then
                                                                    Dim myBCstrMsg As String = objProductKeyInfo.BroadcastMsg
                                                                    myBCstrMsg = Replace(myBCstrMsg, "[break]", vbNewLine)
                                                                    myBCstrMsg = Replace(myBCstrMsg, "[BREAK]", vbNewLine)
                                                                    AppendMsg(strSplashScreenMessage, myBCstrMsg)
                                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_BroadcastMsg
                                                                End If
                                                            Else
                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SKIPPING check for broadcasted messages.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                            End If

                                                            '-- Populate new Edition object...
                                                            mobjEdition.Copy(objProductKeyInfo.Edition)

                                                            ' The edition copied just above is what handlers
                                                            ' receive.
                                                            RaiseEvent AftObtainingEditionInfo(mobjEdition)

                                                            'TFS 16906 foxrel-10458 Block all other actions if Reg Lic curr rev is EXPIRED or DISABLED...
                                                            'TFS 33434 foxrel-18748
                                                            If (mvenmCurrentProduct = FOXEnum.genmProduct.enmFTX_Server AndAlso CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFTX_SERVER_PERMIT_TO_RUN).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureNotPermitted) Then
                                                                'rev 2.1.10.1003 TFS 19934 foxrel-9627
                                                                'TFS 43460 foxrel-26612
                                                                AppendMsg(strSplashScreenMessage, mobjEdition.GetBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.enmBF_Review, ""))
                                                                ' The If/ElseIf chain tests one permission feature
                                                                ' per product: server, OCR, ER and FoxBot each have
                                                                ' their own. Only the current product's feature is
                                                                ' tested. A product not in the list, or a permitted
                                                                ' feature, goes on to the Else.
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                blnVerifyLicReturn = False
                                                            ElseIf (mvenmCurrentProduct = FOXEnum.genmProduct.enmFTX_OCR AndAlso CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFT_ES_F_ALLOW_SCHEDULING_TODO_ITEM_DELETION_FOX_OCR_PERMIT_TO_DELETE_TODO_LIST_ITEM_FOR_FOX_OCR).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureNotPermitted) Then
                                                                'TFS 43460 foxrel-26612
                                                                AppendMsg(strSplashScreenMessage, mobjEdition.GetBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.enmBF_Fox_OCR, ""))
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                blnVerifyLicReturn = False
                                                            ElseIf (mvenmCurrentProduct = FOXEnum.genmProduct.enmFTX_ER AndAlso CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFT_ER_F_DOCS_PERMIT_TO_REVIEW_DOCS_AND_DATA_FT_ER_R_REVIEW_DOCS_AND_INDEXING_DATA).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureNotPermitted) Then
                                                                'rev 2.1.10.1003 TFS 19934 foxrel-9627
                                                                AppendMsg(strSplashScreenMessage, mobjEdition.GetBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.enmBF_ER, ""))
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                blnVerifyLicReturn = False
                                                                'TFS 48790 foxrel-30628.1
                                                            ElseIf (mvenmCurrentProduct = FOXEnum.genmProduct.enmFoxBot AndAlso CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFB_CreateRuleProcess).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureNotPermitted) Then
                                                                AppendMsg(strSplashScreenMessage, mobjEdition.GetBlockedFeatureMsg(FOXEnum.genmBlockableFeatures.enmBF_FOXBOT, ""))
                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                blnVerifyLicReturn = False
                                                            Else
                                                                'TFS 4205 rel-71933
                                                                'If we're running FOXBOT and the FoxBotSiteLicense flag is set on the machine, update the var that
                                                                'stores the FoxBotSiteLicense value in CLicenseActivationHelper.
                                                                If (mvenmCurrentProduct = FOXEnum.genmProduct.enmFoxBot) Then
                                                                    ' Only the custom-setting permission copies the
                                                                    ' server's FoxBotSiteLicense into mblnFoxBotSiteLic.
                                                                    ' Any other permission value leaves the field as it
                                                                    ' was.
                                                                    If CType(objProductKeyInfo.Edition.Features.Item(FOXEnum.genmFeatureID.enmFB_CreateRuleProcess).Value, FOXEnum.genmFeaturePermissionType1) = FOXEnum.genmFeaturePermissionType1.enmFeatureCustomSettingPermitted Then
                                                                        mblnFoxBotSiteLic = objProductKeyInfo.FoxBotSiteLicense
                                                                    End If
                                                                End If

                                                                '-- Update (or add) TempLicense flag in License file if it has been updated on server...
                                                                '   Do not check Activated flag, not returning it for security purposes.
                                                                TrialDaysRemaining = objProductKeyInfo.TrialRemaining
                                                                TrialMode = objProductKeyInfo.Trial
                                                                ' Same trial sync as on the other path. The
                                                                ' properties are always set, but the file is written
                                                                ' only when it differs from the server.
                                                                If (objPPLicHelper.TrialLicense <> objProductKeyInfo.Trial _
                                                                    OrElse objPPLicHelper.RemainingTrialDays <> objProductKeyInfo.TrialRemaining) Then
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
                                                                        If (objPPLicHelper.TrialLicense <> objProductKeyInfo.Trial) Then
                                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "TempFlag does NOT match -> Current TempFlag = " & CType(objPPLicHelper.TrialLicense, String) & "; License Server TempFlag = " & CType(objProductKeyInfo.Trial, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        End If
                                                                        If (objPPLicHelper.RemainingTrialDays <> objProductKeyInfo.TrialRemaining) Then
                                                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "RemainingTempDays does NOT match -> Current RemainingTempDays = " & CType(objPPLicHelper.RemainingTrialDays, String) & "; License Server RemainingTempDays = " & CType(objProductKeyInfo.TrialRemaining, String), 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        End If
                                                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    End If
                                                                    '-- Update Activation server properties in License File, then make a Backup copy...
                                                                    objPPLicHelper.UpdateLicFile_TrialLicense(strLicensePath, objProductKeyInfo.Trial, objProductKeyInfo.TrialRemaining)
                                                                    ' The backup is taken only after the trial fields
                                                                    ' were rewritten.
                                                                    objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                End If

                                                                '-- Now check if license is DISABLED...
                                                                If (objProductKeyInfo.Disabled = True) Then
                                                                    'Disabled...
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key has been DISABLED!", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    ' The file is brought into line with the server
                                                                    ' before the disabled-key message. This path also
                                                                    ' chooses the contact text by build flag.
                                                                    If (objPPLicHelper.ProductKeyEnabled = True) Then
                                                                        '-- Update Additional activation properties in License File, then make a Backup copy...
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & CType(objPPLicHelper.ProductKeyEnabled, String) & "; License Server Disabled Flag = " & CType(objProductKeyInfo.Disabled, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, False)
                                                                        objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                    End If
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "INVALID License (DISABLED Product Key) -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                    If Not gblnAlviTroContentverseBuild Then
                                                                        AppendMsg(strSplashScreenMessage, "Your Product Key, " & objPPLicHelper.ProductKey & ", has been disabled." & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    Else
                                                                        AppendMsg(strSplashScreenMessage, "Your Product Key, " & objPPLicHelper.ProductKey & ", has been disabled." & vbNewLine & vbNewLine & "For technical support, please contact Alvitro at support@partnerdesk.example or 1-800-555-0165.")
                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                    End If
                                                                    blnVerifyLicReturn = False
                                                                Else
                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Product Key is ENABLED.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                    If (objPPLicHelper.ProductKeyEnabled = False) Then
                                                                        '-- Update Additional activation properties in License File, then make a Backup copy...
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & CType(objPPLicHelper.ProductKeyEnabled, String) & "; License Server Disabled Flag = " & CType(objProductKeyInfo.Disabled, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        ' Re-enabling the file lets later offline checks see
                                                                        ' the key as enabled again.
                                                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, True)
                                                                        objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                    End If

                                                                    '7-16-2013 TFS #:  38028  Work Item #:  foxrel-21473
                                                                    '- Check the activation method...  If MANUAL -> update License Server.
                                                                    If (objPPLicHelper.ManualActivation = True) Then
                                                                        '*** This will UPDATE the License Pool with the current activated (licensed) status of the Product Key...
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "The License was MANUALLY activated -> BEFORE calling UpdateLicense().", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        .Timeout = 10000
                                                                        ' Same UpdateLicense call as on the other path. The
                                                                        ' dot refers to mobjLicenseActivation, and the names
                                                                        ' come from objLicActivationHelper.
                                                                        If (.UpdateLicense(uErrorInfo, objPPLicHelper.ProductKey, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, objPPLicHelper.SuiteLicenseCount, strLicensePath, objPPLicHelper.EnterpriseLicenseMode, objProductKeyInfo.Activated) = True) Then
                                                                            'Success -> Update LIC File flag and exit.
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to UpdateLicense() -> Returned TRUE -> SUCCESSFULLY updated License Pool -> Update License flag to AUTO.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            objPPLicHelper.UpdateLicFile_ActivationMethod(strLicensePath, False)
                                                                            ' The activation method becomes automatic only after
                                                                            ' UpdateLicense succeeds, so a failed call leaves
                                                                            ' the file in manual mode and the next start tries
                                                                            ' again.
                                                                            objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                        Else
                                                                            '-- FAILED to update License Pool -> Notify USER.
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to UpdateLicense() -> Returned FALSE -> Error: " & CType(uErrorInfo.Number, String) & "; Err Desc: " & uErrorInfo.Description, 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            ' Error 20 stops startup, and on this path the
                                                                            ' invalid-licence warning is posted first.
                                                                            If (uErrorInfo.Number = 20) Then
                                                                                'Failure -> INVALID -> Exit and return False.
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "License Pool was NOT found -> INVALID License. Exit and return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                AppendMsg(strSplashScreenMessage, "Warning:  Could not locate a valid license pool for this server." & vbNewLine & "Error:  " & CType(uErrorInfo.Number, String) & vbNewLine & vbNewLine & "Please reactivate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                blnVerifyLicReturn = False
                                                                            ElseIf (uErrorInfo.Number = 1000) Then
                                                                                'Failed to communicate with License Server -> Exit and return TRUE
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Failed to communicate with License Server -> Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            Else
                                                                                'Some other ERROR...  just exit and return true.
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Unhandled License Error -> Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        '*** Product Key activated automatically -> get License Pool information -> update License file accordingly.
                                                                        '   Query for License Pool.  Add License Pool information if successful. 3-31-04
                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "License was AUTOMATICALLY (internet) activated. BEFORE calling QueryLicensePoolInfoByMachine().", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                        .Timeout = 10000
                                                                        ' The pool query runs for automatically activated
                                                                        ' keys. Its result decides between syncing the file
                                                                        ' and the error branches below.
                                                                        If (.QueryLicensePoolInfoByMachine(uPoolInfo, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, objPPLicHelper.ProductKey, objPPLicHelper.LicensePath) = True) Then
                                                                            'Success -> uPoolInfo contains info about License Pool.
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to QueryLicensePoolInfoByMachine() -> Returned TRUE -> SUCCESSFULLY retrieved License Pool.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            ' Same five-field comparison as above. Each
                                                                            ' differing field is written, then one backup is
                                                                            ' made.
                                                                            If (objPPLicHelper.SuiteLicenseCount <> uPoolInfo.License _
                                                                                OrElse objPPLicHelper.FTXLicenseCount <> uPoolInfo.FTXLicenses _
                                                                                OrElse objPPLicHelper.FTXSiteLicense <> uPoolInfo.FTXSiteLicense _
                                                                                OrElse objPPLicHelper.FoxBotSiteLicense <> uPoolInfo.FoxBotSiteLicense _
                                                                                OrElse objPPLicHelper.FoxBotLicenseCount <> uPoolInfo.FoxBotLicenses) Then

                                                                                If (objPPLicHelper.SuiteLicenseCount <> uPoolInfo.License) Then
                                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "SuiteLicenseCount does NOT match -> Current LicCount = " & CType(objPPLicHelper.SuiteLicenseCount, String) & "; License Server LicCount = " & CType(uPoolInfo.License, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                    objPPLicHelper.UpdateLicFile_LicenseCount(strLicensePath, uPoolInfo.License)
                                                                                End If

                                                                                'Added FoxBot COunter
                                                                                If (objPPLicHelper.FoxBotLicenseCount <> uPoolInfo.FoxBotLicenses) Then
                                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FoxBot LicenseCount does NOT match -> Current FoxBot LicCount = " & CType(objPPLicHelper.FoxBotLicenseCount, String) & ";  License Server LicCount = " & CType(uPoolInfo.FoxBotLicenses, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                    objPPLicHelper.UpdateLicFile_FoxBotLicenseCount(strLicensePath, uPoolInfo.FoxBotLicenses)
                                                                                End If

                                                                                If (objPPLicHelper.FoxBotSiteLicense <> uPoolInfo.FoxBotSiteLicense) Then
                                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FoxBotSiteLicense does NOT match -> Current FoxBotSiteLicense = " & CType(objPPLicHelper.FoxBotSiteLicense, String) & ";  License Server LicCount = " & CType(uPoolInfo.FoxBotSiteLicense, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                    objPPLicHelper.UpdateLicFile_FoxBotSiteLicense(strLicensePath, uPoolInfo.FoxBotSiteLicense)
                                                                                End If

                                                                                If (objPPLicHelper.FTXLicenseCount <> uPoolInfo.FTXLicenses) Then
                                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "LicenseCount does NOT match -> Current LicCount = " & CType(objPPLicHelper.FTXLicenseCount, String) & "; License Server LicCount = " & CType(uPoolInfo.FTXLicenses, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                    objPPLicHelper.UpdateLicFile_FTXLicenseCount(strLicensePath, uPoolInfo.FTXLicenses)
                                                                                End If

                                                                                If (objPPLicHelper.FTXSiteLicense <> uPoolInfo.FTXSiteLicense) Then
                                                                                    If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "FTXSiteLicense does NOT match -> Current FTXSiteLicense = " & CType(objPPLicHelper.FTXSiteLicense, String) & "; License Server LicCount = " & CType(uPoolInfo.FTXSiteLicense, String) & " -> Update License to MATCH License Server settings.", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                    objPPLicHelper.UpdateLicFile_FTXSiteLicense(strLicensePath, uPoolInfo.FTXSiteLicense)
                                                                                End If

                                                                                ' One backup after all the differing fields were
                                                                                ' written.
                                                                                objPPLicHelper.BackupLicFile(strLicensePath, True, True)
                                                                            End If

                                                                            ' Checked against the server's pool values whether
                                                                            ' or not the file was just updated. All three counts
                                                                            ' at zero or below and both site flags False means
                                                                            ' the pool holds nothing. Example: counts 0, 0 and 0
                                                                            ' with both flags False stops startup, while a
                                                                            ' single FTX licence or either site flag set lets it
                                                                            ' go on.
                                                                            If (uPoolInfo.License <= 0 _
                                                                                AndAlso uPoolInfo.FTXLicenses <= 0 _
                                                                                AndAlso uPoolInfo.FTXSiteLicense = False _
                                                                                AndAlso uPoolInfo.FoxBotLicenses <= 0 _
                                                                                AndAlso uPoolInfo.FoxBotSiteLicense = False) Then

                                                                                'INVALID - License Pool EXISTS but has 'zero' licenses activated!
                                                                                'Critical Error...
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "License Pool EXISTS but has NO activated licenses -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                AppendMsg(strSplashScreenMessage, "Warning:  License activation required." & vbNewLine & vbNewLine & "Please activate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                                                                                venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                ' The result is False here, but the loop still ends
                                                                                ' at the Exit Do below, so the remaining steps are
                                                                                ' not affected.
                                                                                blnVerifyLicReturn = False
                                                                            End If
                                                                        Else
                                                                            'Failed to retrieve License Pool information...  Exit and return FALSE.
                                                                            If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "AFTER call to QueryLicensePoolInfoByMachine() -> Returned FALSE -> Error: " & CType(uPoolInfo.infoError.Number, String) & "; Err Desc: '" & uPoolInfo.infoError.Description & "'", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            ' As above, error 1000 leaves the result True.
                                                                            If (uPoolInfo.infoError.Number = 1000) Then
                                                                                'Failure -> CAN'T REACH SERVER -> Exit and return TRUE.
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                            ElseIf (uPoolInfo.infoError.Number = 20) Then
                                                                                '-- License Pool not found on server in QueryLicensePoolInfoByMachine()...
                                                                                '-- CheckMissingLicPoolProperty will check if a License Pool exists w/ this MachineName.  If it does,
                                                                                '   then we'll assume it's an exising only missing the ProductKey and we'll return TRUE.
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error 20: License Pool NOT Found", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                ' Set False before the lookup, so only a full match
                                                                                ' turns it back to True.
                                                                                blnVerifyLicReturn = False
                                                                                ' The returned value is handled as on the other
                                                                                ' path. Here each error case posts the
                                                                                ' invalid-licence warning before its detailed text.
                                                                                genmLPError = CheckMissingLicPoolProperty(objPPLicHelper.ProductKey, objLicActivationHelper.DomainName, objLicActivationHelper.MachineName, strLicensePath)
                                                                                Select Case genmLPError
                                                                                    Case FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty
                                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                        'Warning:  Verification Errors --
                                                                                        PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                        'LicError (More Detailed error message instead) --
                                                                                        AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseUnexpectedProperty, String) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")
                                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                        Exit Do
                                                                                    Case FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer
                                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                        'Warning:  Verification Errors --
                                                                                        PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                        'LicError (More Detailed error message instead) --
                                                                                        AppendMsg(strSplashScreenMessage, "Your license is invalid." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_PKInUseDifferentServer, String) & vbNewLine & vbNewLine & "Please reactivate your Foxtrot licenses.")
                                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                        Exit Do
                                                                                    Case FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect
                                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Invalid License - Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect, String) & " -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                        'Warning:  Verification Errors --
                                                                                        PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                        'LicError (More Detailed error message instead) --
                                                                                        AppendMsg(strSplashScreenMessage, "The license path is configured incorrectly." & vbNewLine & vbNewLine & "Activation Error: " & CType(FOXEnum.genmLicensePoolError.enmPoolError_LicensePathIncorrect, String) & vbNewLine & vbNewLine & "Please verify the license path in the 'Configure' view of the Foxtrot Administrator.")
                                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                        Exit Do
                                                                                    ' A full match means a pool with these details
                                                                                    ' exists, so startup continues.
                                                                                    Case FOXEnum.genmLicensePoolError.enmAllPropertiesMatch
                                                                                        '-- (Bad way of handling it) Odd coincidence -> Product Key MAY have been deleted
                                                                                        '   from PK table, bypassing the check in QueryPK_Info.  If we return False here,
                                                                                        '   then LC may return TRUE if the QueryLicensePoolInfo is able to communicate
                                                                                        '   with the Server.  See CatchLic Bug #1881...
                                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "QueryLicensePoolInfoByMachine() returned Error -> But CheckMissingLicPoolProperty() returned a MATCHING License Pool -> Return TRUE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                        ' Overrides the False set before the lookup.
                                                                                        blnVerifyLicReturn = True
                                                                                        Exit Do
                                                                                    Case Else
                                                                                        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Could NOT verify License Error -> Return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                        'Warning:  Verification Errors --
                                                                                        PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                        'LicError (More Detailed error message instead) --
                                                                                        AppendMsg(strSplashScreenMessage, "Warning:  Invalid License." & vbNewLine & "Error:  " & uPoolInfo.infoError.Number & vbNewLine & vbNewLine & "Please reactivate your licenses by running the Foxtrot Administrator on the server." & vbNewLine & vbNewLine & "License Path:  " & strLicensePath)
                                                                                        venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                        Exit Do
                                                                                End Select
                                                                            Else
                                                                                'Exit and return FALSE
                                                                                If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Exit and return FALSE", 0, 0, False, FOXEnum.genmTraceLineColor.enmColorDefault, True, False, -1)
                                                                                ' Any pool error other than 1000 and 20 lands here.
                                                                                ' The build flag picks the contact text, and both
                                                                                ' branches set the Exit step.
                                                                                PostInvalidLicWarning_FoxtrotX(strSplashScreenMessage)
                                                                                If Not gblnAlviTroContentverseBuild Then
                                                                                    AppendMsg(strSplashScreenMessage, "License Error:  " & CType(uPoolInfo.infoError.Number, String) & vbNewLine & "Details:  " & uPoolInfo.infoError.Description & vbNewLine & "License Path:  " & strLicensePath & vbNewLine & vbNewLine & "For technical support, please contact Cytemex at rpa-support@helpdesk.example or 1-800-555-0147.")
                                                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                Else
                                                                                    AppendMsg(strSplashScreenMessage, "License Error:  " & CType(uPoolInfo.infoError.Number, String) & vbNewLine & "Details:  " & uPoolInfo.infoError.Description & vbNewLine & "License Path:  " & strLicensePath & vbNewLine & vbNewLine & "For technical support, please contact Alvitro at support@partnerdesk.example or 1-800-555-0165.")
                                                                                    venmStartupStep = FOXEnum.menmStartupStep.enmStep_Exit
                                                                                End If
                                                                                ' Set after the message, so the splash text and the
                                                                                ' result agree.
                                                                                blnVerifyLicReturn = False
                                                                                Exit Do
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End With
                                            End If
                                        End If
                                    End If
                                End If
                            End With
                        End If
                        ' Ends the loop after the key path has run once. Only the first pass with
                        ' no key goes round again.
                        Exit Do
                    End If
                End If
            Loop
        End If

        ' From here on errors are ignored, so the result assignment, the cursor restore and the
        ' cleanup all run even if one of them fails.
        On Error Resume Next

        ' Assigning to the function name sets the value returned at Exit Function.
        VerifyLicense = blnVerifyLicReturn

        ' Puts back the cursor saved before the work started, undoing the wait cursor and any
        ' reset made before a message event.
        Cursor.Current = objPrevCursor

        uServerTimeInfo = Nothing

        'Cleanup
        objCurrentVerInfo = Nothing
        objLastSoftwareVerInfo = Nothing
        objProductKeyInfo = Nothing
        objPPLicHelper = Nothing
        objLicActivationHelper = Nothing
        objPrevCursor = Nothing
        uPoolInfo = Nothing
        uErrorInfo = Nothing
        uProdInfo = Nothing

        ' The trace exit is written only here. Because the error handler resumes back into the
        ' body, a method that hit an error also ends through this line.
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.enmColorDefault, -1)

        ' Stops the normal path from running into the handler below.
        Exit Function

' Entered for any error raised after the On Error line at the top. Errors raised after the On
' Error Resume Next above are skipped and never reach it.
ErrorHandler:
        ' Err is copied first, because the trace and print calls below could change it.
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description

        ' The trace entry is written only when tracing is on. The print call below runs every
        ' time.
        If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDesc, 0, FOXEnum.genmTraceLineColor.enmColorError, -1)
        ' Reports the error through the class's own error output whether or not tracing is on.
        MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDesc)
        ' Continues at the statement after the one that raised. A failing step is skipped, and the
        ' method still reaches the final assignment with whatever result had been set so far.
        Resume Next

    End Function

#End Region

End Class
