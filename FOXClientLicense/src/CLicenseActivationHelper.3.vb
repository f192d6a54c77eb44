' Reconciles a local license file with the activation server and reports through ByRef arguments
' what changed. SynchronizeLicense checks and reads the file with a CProtPlusLicenseHelper and
' stops early if the path is blank, the file fails its check or read, or it holds no activated
' product key. It then asks the server about that key and rewrites each local value that differs:
' license model, trial flag and days, enabled state, and the license pool counts. Any rewrite sets
' the return value to True. Every early exit jumps to Cleanup, which restores the cursor and
' releases the helpers.
Option Explicit On
Option Strict On

Imports FOXDiag.modDiag
Imports FOXEnum

Partial Public Class CLicenseActivationHelper
    Implements IDisposable

    '------------------------------------------------------------------------------------------------------------------------
    ' Name: SynchronizeLicense
    ' Creation Date: Wed: 02/10/2021
    '   Revision Date: Wed: 02/10/2021: ~
    '                  : Wed: 09/08/2023: Add blnShowBroadcastMessage Parameter; Don't Handle Broadcasted Msgs in FTSuite.exe
    '                  : Wed: 10/17/2023: Eliminate SUITE.CheckInternet = True condition
    ' Purpose: Contact Activation Server and sync data with the .lf License File.
    '       returns TRUE or FALSE indicating whether or not anything was updated in the .lf License File
    '------------------------------------------------------------------------------------------------------------------------
    Public Function SynchronizeLicense(strLicensePath As String, Optional ByRef blnSuiteLicCountChanged As Boolean = False, Optional ByRef intSuiteLicCountBefore As Integer = 0, Optional ByRef intSuiteLicCountAfter As Integer = 0, Optional ByRef blnFTXLicCountChanged As Boolean = False, Optional ByRef intFTXLicCountBefore As Integer = 0, Optional ByRef intFTXLicCountAfter As Integer = 0, Optional ByRef blnFTXSiteLicChanged As Boolean = False, Optional ByRef blnFTXSiteLicBefore As Boolean = False, Optional ByRef blnFTXSiteLicAfter As Boolean = False, Optional ByRef strLicMachineName As String = "", Optional blnShowBroadcastMessage As Boolean = False, Optional ByRef strSplashScreenMessage As String = "", Optional ByRef intStartupStep As Integer = 0, Optional ByRef blnFoxBotLicCountChanged As Boolean = False, Optional ByRef intFoxBotLicCountBefore As Integer = 0, Optional ByRef intFoxBotLicCountAfter As Integer = 0, Optional ByRef blnFoxBotSiteLicChanged As Boolean = False, Optional ByRef blnFoxBotSiteLicBefore As Boolean = False, Optional ByRef blnFoxBotSiteLicAfter As Boolean = False, Optional ByRef intLicenseModelAfter As Integer = 0) As Boolean

#Region "Initialize Local Variables"
        Dim objCursor As Cursor = Cursors.Default
        Dim objPPLicHelper As CProtPlusLicenseHelper = Nothing
        Dim objKey As CProductKeyInfo = Nothing
        Dim intReturnCode As Integer = 0
        Dim objActivationHelper As CLicenseActivationHelper = Nothing
        ' Created up front so UpdateLicense and QueryLicensePoolInfoByMachine can fill them in;
        ' the pool's infoError is read when the pool query fails.
        Dim objPool As LicensePoolInfo = New LicensePoolInfo
        Dim objError As ErrorInfo = New ErrorInfo
        Dim blnReturnCode2 As Boolean = False
        Dim intErrNumber As Integer = 0
        Dim strErrDescription As String = String.Empty
        ' Guard for the single retry: it turns True the first time UpdateLicense is called, so the
        ' failed pool query at the end jumps back to RetryUpdateLicense at most once.
        Dim blnCallDataTransfer As Boolean = False
        Dim intErrorCode As Integer = 0
        Dim strErrorString As String = String.Empty
        ' Filled only by the diagnostic date/time query, which runs when QueryProductKeyInfo fails
        ' with a code other than 1 and tracing is on.
        Dim objTime As New ServerTimeInfo
        ' Typed copy of the caller's ByRef intStartupStep; it is written back to intStartupStep
        ' only when a broadcast message is queued.
        Dim enmStartupStep As menmStartupStep = CType(0, menmStartupStep)
#End Region

        ' From here on, a runtime error goes to ErrorHandler, which logs it and resumes at the
        ' next statement, so the sync goes on instead of failing.
        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' The incoming step number is cast as it stands, with no range check, so any integer the
        ' caller passes becomes the starting enum value.
        enmStartupStep = CType(intStartupStep, menmStartupStep)

        ' The current cursor is saved before the wait cursor is shown, and Cleanup puts it back on
        ' every exit path.
        objCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' Inside this block an unqualified name such as ProductKey refers to this instance, while
        ' the nested With blocks later change what a leading dot refers to.
        With Me
            ' The return value starts as False, and only the branches that rewrite the license
            ' file raise it to True, so True means at least one value was rewritten.
            SynchronizeLicense = False

            ' A path that is empty or only whitespace ends the sync at once: nothing is read and
            ' the result stays False.
            If Trim(strLicensePath) = "" Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NO License Path supplied -> Exit and Return FALSE")
                End If
                GoTo Cleanup
            End If

            ' objKey is filled later by QueryProductKeyInfo; every server-side value compared
            ' below (Trial, TrialRemaining, Disabled, Edition features, BroadcastMsg) is read from
            ' it.
            objKey = New CProductKeyInfo
            objKey.Diag = mobjDiag

            '------------------------------------------------------------------------------------------------------------------------
            'Instantiate objPPLicHelper
            'Purpose: reset license file and throw alarm in FTSuite.Hwnd under the following conditions:
            '         No Admin rights and .lf file has -3 write flag
            '         the .lf file has been modified outside of this object, or has become peverse in some other way
            '         ***Don't confuse a corrupt license file with a license file reset from activation server 
            '------------------------------------------------------------------------------------------------------------------------
            objPPLicHelper = New CProtPlusLicenseHelper
            ' The helper shares this instance's activation, Win32 and diagnostics objects, so its
            ' file operations use the same connection settings and trace output.
            objPPLicHelper.LicenseActivation = mobjLicenseActivation
            objPPLicHelper.FTWin32Helper = mobjFTWin32Helper
            objPPLicHelper.Diag = mobjDiag

            '------------------------------------------------------------------------------------------------------------------------
            '1) Check Access to License. 
            'Purpose:
            'Returns 1001 for unknown error
            'Returns FALSE if possible License.lf corruption and resets license by grabbing .bin backup.
            'Alarms in FTSuite.Hwnd if corruption occurs.
            '               Returns TRUE if no differences between pair files
            '------------------------------------------------------------------------------------------------------------------------

            If objPPLicHelper.CheckLicenseFile(strLicensePath, intReturnCode, intErrNumber, strErrDescription) = False Then
                ' Code 1001 only changes which trace message is written. Both branches leave the
                ' result False and exit through Cleanup.
                If intReturnCode = 1001 Then 'Case Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "CheckLicenseFile Returned FALSE -> Return FALSE")
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Unknown Error Number:" & intErrNumber & "; Err Description: '" & strErrDescription & "'")
                        End If
                    End If
                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "CheckLicenseFile -> Returned FALSE -> PP License Error: " & intReturnCode & " -> Return FALSE")
                    End If
                End If
                ' A failed access check stops the sync before anything is read from or written to
                ' the file.
                GoTo Cleanup
            End If
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "CheckLicenseFile -> Returned TRUE -> Verified Full Access to License")
            End If

            '------------------------------------------------------------------------------------------------------------------------
            '-> Otherwise, if we made it past these potential reasons for failure, then we have full access to the License File.
            '2) Query License File
            '------------------------------------------------------------------------------------------------------------------------

            If objPPLicHelper.QueryLicenseFile(strLicensePath, "FTSuite.lf") = False Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueryLicenseFile() -> Returned FALSE -> FAILED to read properties of License -> Return TRUE")
                End If
                ' Whatever the trace text says, this exit leaves the function returning False.
                GoTo Cleanup
            End If
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueryLicenseFile() -> Returned TRUE -> SUCCESSFULLY read properties of License.")
            End If

            '=> otherwise, we successfully queried all properties of the License File

            If objPPLicHelper.ProductKey = "" Then
                '3) No Product Key - may be virgin License File that requires restore of "professional" license settings
                blnReturnCode2 = objPPLicHelper.CheckBackupLicFile_NoInternet
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NO Product Key -> Virgin License File detected -> Called CheckBackupLicFile_NoInternet() to RESTORE Backup License File (IF it exists)")
                End If
                ' The restored key is copied to this instance's ProductKey only when the restore
                ' succeeded and produced a non-empty key. The next check reads the helper's
                ' ProductKey again, so a restored key lets the sync go on if LicFileActivated is
                ' also True.
                If blnReturnCode2 Then
                    If objPPLicHelper.ProductKey <> "" Then ProductKey = objPPLicHelper.ProductKey
                End If
            End If
            '------------------------------------------------------------------------------------------------------------------------
            '4) Does the .ProductKey = ""?
            '-> if NO ProductKey is found or the LicfileActivated=FALSE, then the License File is not activated
            '------------------------------------------------------------------------------------------------------------------------
            If objPPLicHelper.ProductKey = "" OrElse objPPLicHelper.LicFileActivated = False Then
                'No Product Key was found. License is not activated.
                If mobjDiag IsNot Nothing Then
                    ' The trace tells the two not-activated causes apart: a missing key is
                    ' reported first, and otherwise the cleared LicFileActivated flag.
                    If mobjDiag.IsTraceOn Then
                        If objPPLicHelper.ProductKey = "" Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "NO Product Key -> License NOT been activated.")
                        Else
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "LicFileActivated flag = FALSE -> License must be re-activated.")
                        End If
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Return FALSE")
                    End If
                End If
                ' An unactivated license is never sent to the server; the function returns False
                ' without changing the file.
                GoTo Cleanup
            Else
                '------------------------------------------------------------------------------------------------------------------------
                '5) Product Key EXISTS and 
                '                          objPPLicHelper.ProductKey <> ""
                '------------------------------------------------------------------------------------------------------------------------
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Key EXISTS -> License has been activated -> ProductKey = " & objPPLicHelper.ProductKey)
                End If
                ' A separate instance of this same class is used only to supply DomainName and
                ' MachineName for the server calls. It receives the license path before those
                ' properties are read.
                objActivationHelper = New CLicenseActivationHelper
                With objActivationHelper
                    .FTWin32Helper = mobjFTWin32Helper
                    .Diag = mobjDiag
                    .LicensePath = strLicensePath

                    If mobjDiag IsNot Nothing Then
                        ' The trace at this point records the domain and machine names that will
                        ' identify this client in the pool calls below.
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Obtain DomainName and MachineName of License Server at: '" & strLicensePath & "' -> DomainName='" & .DomainName & "' -> MachineName='" & .MachineName & "'")
                    End If

                    '------------------------------------------------------------------------------------------------------------------------
                    '6) Communication with License Server
                    'Purpose: retrieves info from Database about Product Key in License File, for later comparison
                    '-> Obtain DomainName and Machine Name from FTWin32Helper
                    '-> Retrieve info from license server about Product Key
                    '
                    '*****This info gets copied to important variables in License File
                    '------------------------------------------------------------------------------------------------------------------------
                    If .MachineName = "" Then
                        ' An empty machine name ends the sync here with only a trace entry. No
                        ' server call is made and the result stays False.
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Obtain DomainName and MachineName of License Server at: '" & strLicensePath & "' -> DomainName='" & .DomainName & "' -> MachineName='" & .MachineName & "'")
                        End If
                    ElseIf mobjLicenseActivation.IsActivationServerReachable = False Then 'ensure internet connectivity
                        ' When the activation server cannot be reached, nothing local is touched
                        ' and the function returns False.
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "IsActivationServerReachable() -> Returned FALSE. No Internet Connection -> Return FALSE")
                        End If
                    Else
                        '------------------------------------------------------------------------------------------------------------------------
                        '-> Request production details for Product Key from License Server 
                        '   in order to populate license properties (next)
                        '------------------------------------------------------------------------------------------------------------------------

                        With mobjLicenseActivation
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "IsActivationServerReachable() -> Returned TRUE -> Before call to QueryProductKeyInfo() -> ProductKey = " & objPPLicHelper.ProductKey)
                            End If

                            ' The activation object's Timeout is set to 10000 before each server
                            ' request in this method.
                            .Timeout = 10000
                            ' On success this call fills objKey with the server's record for the
                            ' product key. On failure it sets intErrorCode and strErrorString.
                            If .QueryProductKeyInfo(objPPLicHelper.ProductKey, objKey, intErrorCode, strErrorString) = False Then
                                'the product key is either invalid, disabled, or the server could not be reached
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueryProductKeyInfo() -> Returned FALSE -> Error = " & intErrorCode & "; Err Desc: " & strErrorString)
                                End If

                                ' Error code 1 is the only case that changes the file: the local
                                ' license properties are reset. Every other failure just exits
                                ' with False.
                                If intErrorCode = 1 Then
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Key is INVALID -> RESET License -> Exit and Return FALSE")
                                    End If
                                    ' The reset's return code lands in intReturnCode and is not
                                    ' checked; the function still returns False afterwards.
                                    objPPLicHelper.ResetLicenseProperties(strLicensePath, intReturnCode)
                                Else
                                    ' The server date/time probe sits inside the IsTraceOn test,
                                    ' so it runs only when tracing is on and only to record
                                    ' whether the server still answers.
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Exit -> Return FALSE")
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before Diagnostic call to QueryLicenseServerDateTime()")
                                            .Timeout = 10000
                                            objTime = New ServerTimeInfo
                                            ' A failed probe reports its error from
                                            ' objTime.infoError, and a successful one reports the
                                            ' server's date and time fields.
                                            If .QueryLicenseServerDateTime(objTime) = False Then
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() FAILED! -> Error=" & objTime.infoError.Number & ": '" & objTime.infoError.Description & "'")
                                            Else
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before Exiting, test communication with Activation Server -> Call to QueryLicenseServerDateTime() SUCCEEDED! -> Date = " & objTime.Month & "/" & objTime.Day & "/" & objTime.Year & " -> Time = " & objTime.Hour & ":" & objTime.Minute & ":" & objTime.Second)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                'Fox retrieved info from database
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueryProductKeyInfo() -> Returned TRUE -> SUCCESSFULLY retrieved info about Product Key.")
                                End If

                                '------------------------------------------------------------------------------------------------------------------------
                                'Fox successfully retrieved Product Key data from License Server
                                'We can use this time to get the server's Feature Licensing Model and make the client's agree if they do not
                                '------------------------------------------------------------------------------------------------------------------------

                                Select Case CType(objKey.Edition.Features(genmFeatureID.LicensingModel).Value, FOXEnum.genmFeatureLicensingModel)
                                    ' The server's licensing-model feature is mapped to the
                                    ' integer stored in the file: Professional 3, Standard 1,
                                    ' Trail 2, anything else 0. The result always reaches the
                                    ' caller through intLicenseModelAfter once the key query has
                                    ' succeeded.
                                    Case FOXEnum.genmFeatureLicensingModel.Professional : intLicenseModelAfter = 3
                                    Case FOXEnum.genmFeatureLicensingModel.Standard : intLicenseModelAfter = 1
                                    Case FOXEnum.genmFeatureLicensingModel.Trail : intLicenseModelAfter = 2
                                    Case Else : intLicenseModelAfter = 0
                                End Select
                                ' Example: the server reports Standard, so intLicenseModelAfter is
                                ' 1; the file holds 3, so the file is rewritten to 1. The return
                                ' becomes True only if that write succeeds.
                                If objPPLicHelper.FeatureLicenseModel <> intLicenseModelAfter Then
                                    'compare flag
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Temp intLicenseModel Flag does NOT match -> objPPLicHelper.FeatureLicenseModel = " & objPPLicHelper.FeatureLicenseModel.ToString & ";  License Server Temp intLicenseModel = " & intLicenseModelAfter.ToString)
                                    End If
                                    'update
                                    If objPPLicHelper.UpdateLicFile_LicenseModel(strLicensePath, intLicenseModelAfter) = False Then
                                        'Fox failed to update License Temp flag
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Call to objPPLicHelper.UpdateLicFile_LicenseCount(" & strLicensePath & ", " & intLicenseModelAfter.ToString & ") Failed", , , True)
                                        End If
                                    Else
                                        'update worked
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft Call to objPPLicHelper.UpdateLicFile_LicenseCount(" & strLicensePath & ", " & intLicenseModelAfter.ToString & ")  intLicenseModel SUCCESS -> objPPLicHelper.FeatureLicenseModel = " & objPPLicHelper.FeatureLicenseModel.ToString & ";  License Server Temp intLicenseModel = " & intLicenseModelAfter.ToString)
                                        End If
                                        SynchronizeLicense = True
                                    End If
                                End If
                                ' The last-contact date is recorded after every successful key
                                ' query, whether or not any value differed.
                                UpdateLastContactDate(strLicensePath, objPPLicHelper.ProductKey)
                                '---------------------------------------------------------------------------
                                'The following data is inherant in a product key and the custom, perpetual, trial, etc. settings
                                'correspond to the product key that's being used

                                '7) Is License Trial software?
                                'if the objKey.Trial flag from the license server matches objPPLicHelper.TrialLicense, continue
                                '------------------------------------------------------------------------------------------------------------------------
                                If (objPPLicHelper.TrialLicense <> objKey.Trial) OrElse (objPPLicHelper.RemainingTrialDays <> objKey.TrialRemaining) Then
                                    ' A difference in either the trial flag or the remaining days
                                    ' rewrites both. For example, a file showing 10 remaining days
                                    ' against the server's 7 is rewritten with the server's flag
                                    ' and 7 days.
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            If objPPLicHelper.TrialLicense <> objKey.Trial Then
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "TempFlag does NOT match -> Current TempFlag = " & objPPLicHelper.TrialLicense & ";  License Server TempFlag = " & objKey.Trial)
                                            End If
                                            If objPPLicHelper.RemainingTrialDays <> objKey.TrialRemaining Then
                                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "RemainingTempDays does NOT match -> Current RemainingTempDays = " & objPPLicHelper.RemainingTrialDays & ";  License Server RemainingTempDays = " & objKey.TrialRemaining)
                                            End If
                                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Update License to MATCH License Server settings.")
                                        End If
                                    End If
                                    ' The result of this update call is not checked; the return
                                    ' value is set to True regardless.
                                    objPPLicHelper.UpdateLicFile_TrialLicense(strLicensePath, objKey.Trial, objKey.TrialRemaining)
                                    SynchronizeLicense = True
                                End If

                                '---------------------------------------------------------------------------
                                '8) Broadcast Message
                                '-> Retrieve the current Broadcast Message then determine if it needs to be shown
                                '---------------------------------------------------------------------------
                                If blnShowBroadcastMessage Then
                                    ' HandleShowBroadcastMessage decides whether objKey's message
                                    ' should be shown. If it should, the text is appended to the
                                    ' caller's splash message and the startup step is advanced so
                                    ' the caller knows to display it.
                                    If HandleShowBroadcastMessage(objKey) Then
                                        AppendMsg(strSplashScreenMessage, objKey.BroadcastMsg)
                                        enmStartupStep = menmStartupStep.ShowBroadcastMessage
                                        ' The enum is written back to the ByRef integer, so the
                                        ' caller sees the ShowBroadcastMessage step number.
                                        intStartupStep = enmStartupStep
                                    End If
                                Else
                                    ' With blnShowBroadcastMessage False, the broadcast is neither
                                    ' checked nor shown, and strSplashScreenMessage and
                                    ' intStartupStep stay as the caller passed them.
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SKIPPING check for broadcasted messages.")
                                    End If
                                End If
                                '---------------------------------------------------------------------------
                                '9) Is Product Key Disabled?
                                '---------------------------------------------------------------------------
                                If objKey.Disabled Then
                                    ' A key disabled on the server skips the whole license pool
                                    ' section below. Only the local enabled flag is brought into
                                    ' line.
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Key has been DISABLED!")
                                    End If
                                    ' The file is written only when it still marks the key as
                                    ' enabled. A key already stored as disabled leaves the return
                                    ' value unchanged.
                                    If objPPLicHelper.ProductKeyEnabled Then
                                        'compare flag
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & objPPLicHelper.ProductKeyEnabled & ";  License Server Disabled Flag = " & objKey.Disabled & " -> Update License to MATCH License Server settings.")
                                        End If
                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, False)
                                        SynchronizeLicense = True
                                    End If
                                Else 'Product Key is not Disabled
                                    '------------------------------------------------------------------------------------------------------------------------
                                    '10) Product Key is Enabled
                                    '------------------------------------------------------------------------------------------------------------------------
                                    If mobjDiag IsNot Nothing Then
                                        ' Only an enabled key reaches the manual-activation and
                                        ' license pool steps.
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Product Key is ENABLED.")
                                    End If
                                    'compare flag
                                    If objPPLicHelper.ProductKeyEnabled = False Then
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "ProductKeyEnabled Flag does NOT match -> Current Enabled Flag = " & objPPLicHelper.ProductKeyEnabled & ";  License Server Disabled Flag = " & objKey.Disabled & " -> Update License to MATCH License Server settings.")
                                        End If
                                        objPPLicHelper.UpdateLicFile_ProductKeyEnabled(strLicensePath, True)
                                        SynchronizeLicense = True
                                    End If
                                    '------------------------------------------------------------------------------------------------------------------------
                                    '11) Automatic, not Manual, Activation
                                    '* Call UpdateLicense to place customer in the license pool -> will tell us how many licenses we can use.
                                    '------------------------------------------------------------------------------------------------------------------------
                                    If objPPLicHelper.ManualActivation Then
' This label is reached either directly, for a manually activated license, or by the single jump
' back from a failed pool query when UpdateLicense has not yet been tried.
RetryUpdateLicense:
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The License was MANUALLY activated -> BEFORE calling UpdateLicense().")
                                        End If

                                        .Timeout = 10000
                                        ' The flag is set before the call so that a failure here
                                        ' cannot lead back to this label a second time.
                                        blnCallDataTransfer = True
                                        ' UpdateLicense registers this machine in the server's
                                        ' license pool using the product key, domain, machine
                                        ' name, current suite count, path and enterprise mode, and
                                        ' reports problems through objError.
                                        If .UpdateLicense(objError, objPPLicHelper.ProductKey, objActivationHelper.DomainName, objActivationHelper.MachineName, objPPLicHelper.SuiteLicenseCount, strLicensePath, objPPLicHelper.EnterpriseLicenseMode, objKey.Activated) Then
                                            '********************************************************************************
                                            ' You can now reset "Update License" Method back to auto
                                            '********************************************************************************
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER call to UpdateLicense() -> Returned TRUE -> SUCCESSFULLY updated License Pool -> Update License flag to AUTO.")
                                            End If
                                            ' After a successful registration the file's
                                            ' activation method is set to False. Later runs
                                            ' therefore skip this block and go straight to the
                                            ' pool query.
                                            objPPLicHelper.UpdateLicFile_ActivationMethod(strLicensePath, False)
                                            SynchronizeLicense = True
                                            ' A successful registration skips the pool comparison
                                            ' entirely for this run.
                                            GoTo LicensePoolDone
                                        End If
                                        ' A failed registration is only traced; the code falls
                                        ' through and tries the pool query anyway.
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER call to UpdateLicense() -> Returned FALSE -> Error: " & objError.Number & "; Err Desc: " & objError.Description)
                                        End If
                                    End If
                                    '********************************************************************************
                                    ' Update License:
                                    ' 1) get actual license pool from the License Server
                                    ' 2) compare actual license count with previous license count
                                    ' 3) update future license count for remainder of Online Session
                                    '********************************************************************************
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "License was AUTOMATICALLY (internet) activated. BEFORE calling QueryLicensePoolInfoByMachine().")
                                    End If
                                    .Timeout = 10000
                                    ' On success objPool holds the server's license, FTX, FoxBot
                                    ' and site-license values for this machine. Each one is
                                    ' compared separately, and each mismatch is written to the
                                    ' file on its own.
                                    If .QueryLicensePoolInfoByMachine(objPool, objActivationHelper.DomainName, objActivationHelper.MachineName, objPPLicHelper.ProductKey, strLicensePath) Then
                                        'license pool is accurate
                                        'compare pool to last session
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER call to QueryLicensePoolInfoByMachine() -> Returned TRUE -> SUCCESSFULLY retrieved License Pool.")
                                        End If

                                        ' Example: the file holds 5 suite licenses and the pool
                                        ' says 3. The file is rewritten to 3, the caller gets
                                        ' blnSuiteLicCountChanged True and After 3, and the result
                                        ' becomes True.
                                        If objPPLicHelper.SuiteLicenseCount <> objPool.License Then
                                            'compare flag
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "LicenseCount does NOT match -> Current LicCount = " & objPPLicHelper.SuiteLicenseCount & ";  License Server LicCount = " & objPool.License & " -> Update License to MATCH License Server settings.")
                                            End If

                                            ' The changed flag and its before/after values are
                                            ' assigned only on a mismatch; otherwise these ByRef
                                            ' arguments keep whatever the caller passed in.
                                            blnSuiteLicCountChanged = True

                                            objPPLicHelper.UpdateLicFile_LicenseCount(strLicensePath, objPool.License)
                                            intSuiteLicCountBefore = objPPLicHelper.SuiteLicenseCount
                                            intSuiteLicCountAfter = objPool.License
                                            SynchronizeLicense = True
                                        End If

                                        ' The FTX license count follows the same
                                        ' compare-and-rewrite pattern, reporting through the FTX
                                        ' changed, before and after arguments.
                                        If objPPLicHelper.FTXLicenseCount <> objPool.FTXLicenses Then
                                            'compare flag
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FTXLicenseCount does NOT match -> Current FTXLicCount = " & objPPLicHelper.FTXLicenseCount & ";  License Server LicCount = " & objPool.FTXLicenses & " -> Update License to MATCH License Server settings.")
                                            End If

                                            blnFTXLicCountChanged = True
                                            objPPLicHelper.UpdateLicFile_FTXLicenseCount(strLicensePath, objPool.FTXLicenses)
                                            intFTXLicCountBefore = objPPLicHelper.FTXLicenseCount
                                            intFTXLicCountAfter = objPool.FTXLicenses
                                            SynchronizeLicense = True
                                        End If

                                        ' The FoxBot site-license flag follows the same pattern,
                                        ' and its before and after values are captured before the
                                        ' file write.
                                        If objPPLicHelper.FoxBotSiteLicense <> objPool.FoxBotSiteLicense Then
                                            'compare flag
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FoxBotSiteLicense does NOT match -> Current FoxBotSiteLicense = " & objPPLicHelper.FoxBotSiteLicense & ";  License Server FoxBotSiteLicense = " & objPool.FoxBotSiteLicense & " -> Update License to MATCH License Server settings.")
                                            End If
                                            blnFoxBotSiteLicChanged = True
                                            blnFoxBotSiteLicBefore = objPPLicHelper.FoxBotSiteLicense
                                            blnFoxBotSiteLicAfter = objPool.FoxBotSiteLicense

                                            objPPLicHelper.UpdateLicFile_FoxBotSiteLicense(strLicensePath, objPool.FoxBotSiteLicense)
                                            SynchronizeLicense = True
                                        End If

                                        ' The FoxBot license count follows the same pattern,
                                        ' reporting through the FoxBot count arguments.
                                        If objPPLicHelper.FoxBotLicenseCount <> objPool.FoxBotLicenses Then
                                            'compare flag
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FoxBotLicenseCount does NOT match -> Current FoxBotLicCount = " & objPPLicHelper.FoxBotLicenseCount & ";  License Server LicCount = " & objPool.FoxBotLicenses & " -> Update License to MATCH License Server settings.")
                                            End If
                                            blnFoxBotLicCountChanged = True
                                            intFoxBotLicCountBefore = objPPLicHelper.FoxBotLicenseCount
                                            intFoxBotLicCountAfter = objPool.FoxBotLicenses

                                            objPPLicHelper.UpdateLicFile_FoxBotLicenseCount(strLicensePath, objPool.FoxBotLicenses)

                                            SynchronizeLicense = True
                                        End If

                                        ' The FTX site-license flag follows the same pattern,
                                        ' reporting through the FTX site-license arguments.
                                        If objPPLicHelper.FTXSiteLicense <> objPool.FTXSiteLicense Then
                                            'compare flag
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FTXSiteLicense does NOT match -> Current FTXSiteLicense = " & objPPLicHelper.FTXSiteLicense & ";  License Server FTXSiteLicense = " & objPool.FTXSiteLicense & " -> Update License to MATCH License Server settings.")
                                            End If
                                            blnFTXSiteLicChanged = True
                                            objPPLicHelper.UpdateLicFile_FTXSiteLicense(strLicensePath, objPool.FTXSiteLicense)
                                            blnFTXSiteLicBefore = objPPLicHelper.FTXSiteLicense
                                            blnFTXSiteLicAfter = objPool.FTXSiteLicense
                                            SynchronizeLicense = True
                                        End If
                                        ' The helper's machine name is handed back to the caller
                                        ' whether or not any pool value differed.
                                        strLicMachineName = objPPLicHelper.MachineName
                                    Else
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER call to QueryLicensePoolInfoByMachine() -> Returned FALSE -> Error: " & objPool.infoError.Number & "; Err Desc: '" & objPool.infoError.Description & "'")
                                        End If
                                        ' On the first pool failure, if UpdateLicense has not run
                                        ' yet (an automatically activated license), control jumps
                                        ' back once to register the machine and then query the
                                        ' pool again.
                                        If blnCallDataTransfer = False Then GoTo RetryUpdateLicense

                                        ' Once the retry has been spent, the pool is treated as
                                        ' empty: each positive suite or FTX count, and a set FTX
                                        ' site license, is reported as changed and written to the
                                        ' file as 0 or False.
                                        If objPPLicHelper.SuiteLicenseCount > 0 Then
                                            blnSuiteLicCountChanged = True
                                            intSuiteLicCountBefore = objPPLicHelper.SuiteLicenseCount
                                            intSuiteLicCountAfter = 0
                                            objPPLicHelper.UpdateLicFile_LicenseCount(strLicensePath, 0)
                                        End If
                                        If objPPLicHelper.FTXLicenseCount > 0 Then
                                            blnFTXLicCountChanged = True
                                            intFTXLicCountBefore = objPPLicHelper.FTXLicenseCount
                                            intFTXLicCountAfter = 0
                                            objPPLicHelper.UpdateLicFile_FTXLicenseCount(strLicensePath, 0)
                                        End If
                                        If objPPLicHelper.FTXSiteLicense Then
                                            blnFTXSiteLicChanged = True
                                            blnFTXSiteLicBefore = objPPLicHelper.FTXSiteLicense
                                            blnFTXSiteLicAfter = False
                                            objPPLicHelper.UpdateLicFile_FTXSiteLicense(strLicensePath, False)
                                        End If
                                        strLicMachineName = objPPLicHelper.MachineName
                                    End If
' The jump target used after a successful UpdateLicense. It closes the enabled-key branch, so the
' next code to run is Cleanup.
LicensePoolDone:
                                End If
                            End If
                        End With
                    End If
                End With
            End If
        End With

Cleanup:
        ' Errors during cleanup are ignored so that the cursor is restored and the exit trace is
        ' written even if a release step fails.
        On Error Resume Next
        ' Puts back the cursor saved at entry, undoing the wait cursor.
        Cursor.Current = objCursor
        objTime = Nothing
        objKey = Nothing
        objPPLicHelper = Nothing
        objActivationHelper = Nothing
        objCursor = Nothing
        objPool = Nothing
        objError = Nothing

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        End If
        ' Keeps the normal path from falling into the error handler below.
        Exit Function
ErrorHandler:
        ' The error number and text are copied into locals before the logging calls run, and those
        ' copies are what get traced and printed.
        Dim lngErrNum As Integer = Err.Number
        Dim strErr As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErr)
        ' Execution resumes at the statement after the one that failed, so the sync continues and
        ' reaches Cleanup through the normal flow.
        Resume Next
    End Function

End Class
