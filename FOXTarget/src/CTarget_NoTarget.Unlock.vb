' Carries out the unlock-workstation, unmap-drive, unzip and close-app/log-off/reboot/shutdown
' actions. Each Execute_ method reads its parameters from the action's ExtProp bag and translates
' or decrypts them through mobjCore. It then hands the real work to a helper: mobjWin32Helper,
' CUnlockWorkstation or CShutdown. It reports failure by returning False and, on most failing
' paths, by calling mobjRunSettings.Error_Action.SetError. Every method uses On Error with
' labelled cleanup and handler blocks, and traces through mobjDiag only when it exists and tracing
' is on. The unlock and shutdown paths also read shared run and session state (run state, break
' button, bot mode, hub control) to decide whether to act, wait or stop.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Automation
Imports FOXDiag.modGlobals
Imports FOXDiag.modDiag

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region " Constants and Declarations "

    'Win32 Helper
    'FTWin32API

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Executes the Unlock action.
    ''' </summary>
    ''' <param name="objAction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Execute_Unlock(ByRef objAction As FOXProject.CAction) As Boolean

        ' Holds the domain, user name and password passed to UnlockWorkstation until
        ' ClearUnlockValues runs after the wait loop; it is released in L0 on every exit.
        Dim objUnlockWorkstation As FOXCore.CUnlockWorkstation
        Dim strInputUnlockValue As String
        Dim venmResponse As FOXEnum.genmResponseCodes
        Dim intDelay As Integer
        Dim objProcessTimer As FOXTimer.CHighPerformanceTimer
        Dim blnReturn As Boolean = False
        ' Both are cast to genmResponseCodes, so the final check after the timeout writes
        ' venmResponse with values of the same type that the ReadResponseString poll writes.
        ' cintSuccess is also the value venmResponse is compared with when the outcome is judged
        ' after the loop.
        Const cintSuccess As Integer = -1
        Const cintTimedOut As Integer = -3
        Dim objKeyPress As FOXTimer.CHighPerformanceTimer
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' Any runtime error jumps to L1, which traces and prints it and then goes to the L0
        ' cleanup. The method therefore returns whatever blnReturn held when the error occurred:
        ' False unless a success branch had already set it.
        On Error GoTo L1

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 1, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, -1)
        'this is to bypass the CMode code in the central app which blocks non-admin users from executing the 'Unlock' Action
        If mobjGlobals.BlockedFeatures.UnlockAction Then
            ' When the administrator has blocked the action, the method fails here with SetError
            ' and returns False without looking at the workstation or reading any credential.
            Dim strDescription As String = String.Empty
            strDescription = "The " & Chr(34) & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.genmActionUnlockWorkstation) & Chr(34) & " Action has been blocked by the Administrator." & vbNewLine & vbNewLine & "This feature can be unblocked by the Administrator in the Foxtrot Administrator application."
            'add information to the trace file
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strDescription, 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
            'flag an error
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, strDescription, False)
        Else
            ' Created only after the block check passes, so it exists on every later path,
            ' including the already-unlocked early success.
            objUnlockWorkstation = New FOXCore.CUnlockWorkstation
            objUnlockWorkstation.Diag = mobjDiag

            'check whether the workstation is already unlocked
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .IsWorkstationUnlocked().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
            ' Early success: an already unlocked workstation returns True without the admin check,
            ' the credential provider check or any credential lookup, and without recording an
            ' error.
            If mobjWin32Helper.IsWorkstationUnlocked() Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The workstation is already UNLOCKED! Return True.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                'workstation is already unlocked
                'therefore, exit function and return True
                blnReturn = True
                'workstation is locked...
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The workstation is currently LOCKED.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                'new condition added to address CR-1715: the user must at least have Windows Admin Privileges in order to execture the 'Unlock Workstation' Action.
                '--> this is to prevent non-Admin users (and most probably robots too) from unlocking a workstation that they should NOT have access to!
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling ValidateAdminPrivilegesForUnlockWorkstation().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                ' The admin check runs before the credential provider check and before the
                ' credential is read, so a run without admin rights never decrypts the password.
                ' Failing here returns False; this method traces the failure but records no
                ' SetError on this branch.
                If Not ValidateAdminPrivilegesForUnlockWorkstation(True, False, False) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "User does NOT have Admin privileges required to unlock the workstation!", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    'set the flag to false
                    blnReturn = False
                    'user DOES have Admin privilege to unlock the workstation
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "User DOES have Admin privileges required to unlock the workstation.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    'check whether the Credentials to Unlock the workstation are ready
                    'for this Target, 'Credential Provider' is not ready to unlock the workstation
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling ValidateCredentialProviderForUnlockWorkstation().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                    ' A credential provider that is not ready likewise leaves blnReturn False, and
                    ' this method records no SetError for it before reaching L0.
                    If Not ValidateCredentialProviderForUnlockWorkstation(True, False, False) Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Credential Provider is Not ready to unlock the workstation.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        '.Credentials were ready unlock the workstation.
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Credential Provider is READY to unlock the workstation.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)

                        'Retrieve action variables
                        With objAction.ExtProp
                            ' UNLOCK_CREDENTIAL holds a credential name, not a password. The same
                            ' variable is overwritten on the next line with the decrypted password
                            ' of the project credential of that name.
                            strInputUnlockValue = CStr(.Value("UNLOCK_CREDENTIAL"))
                            If mobjProject.Credentials.ExistsByName(strInputUnlockValue) Then
                                strInputUnlockValue = mobjCore.Encryption.Decrypt(mobjProject.Credentials.CredentialByName(strInputUnlockValue).Password)

                            Else
                                ' An unknown credential name fails the action and jumps straight
                                ' to L0. UnlockWorkstation, the wait loop and ClearUnlockValues
                                ' are all skipped, and blnReturn stays False.
                                Dim strDescription As String = "Credential does not exist."
                                'add information to the trace file
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strDescription, 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                'flag an error
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, strDescription, False)
                                GoTo L0
                            End If

                            ' The settle delay is read here but used only after a confirmed
                            ' unlock; it is a number of seconds because it is later passed to
                            ' Pause_Seconds.
                            intDelay = CInt(.Value(CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.const_ActionProperty_IntDelay))))
                        End With

                        'unlock the workstation
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Detected Domain Name -> " & Chr(34) & mobjCore.Generic_Environment.GetDomainName & Chr(34), 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Detected Username -> " & Chr(34) & mobjCore.Generic_Environment.GetWindowsUsername & Chr(34), 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .UnlockWorkstation().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        ' Sends the current domain, the Windows user name and the decrypted
                        ' password. Any result of this call is not used; the outcome is polled
                        ' afterwards through ReadResponseString. The 60000 passed here matches the
                        ' 60000 ms limit applied by the wait loop below.
                        objUnlockWorkstation.UnlockWorkstation(mobjCore.Generic_Environment.GetDomainName, mobjCore.Generic_Environment.GetWindowsUsername, strInputUnlockValue, 0, 60000)
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling .UnlockWorkstation().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        ' The timer starts after the unlock request, so the 60-second budget
                        ' covers only the wait for a response, not the request itself.
                        objProcessTimer = New FOXTimer.CHighPerformanceTimer
                        objProcessTimer.StartTimer()

                        'wait until lock screen response code is returned, up to pre-defined timeout
                        venmResponse = FOXEnum.genmResponseCodes.genmCSPWaiting
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE the loop to await the unlock.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        ' Polls about once per second. Each pass sleeps 1000 ms and then either
                        ' reads the response or, once more than 60000 ms have elapsed, makes one
                        ' final IsWorkstationUnlocked check. For example, with no answer the limit
                        ' is passed on roughly the 61st pass, and the final check assigns success
                        ' or timed-out.
                        Do While venmResponse = FOXEnum.genmResponseCodes.genmCSPWaiting
                            ' A fresh timer on each pass is used only for its one-second pause and
                            ' is dropped straight after.
                            objKeyPress = New FOXTimer.CHighPerformanceTimer
                            objKeyPress.Pause(1000, 0)
                            objKeyPress = Nothing

                            ' The elapsed time is checked before any poll on that pass. Once the
                            ' limit is passed, the response string is no longer read, and the
                            ' desktop's locked state alone decides between success and timed-out.
                            If objProcessTimer.GetElapsedMillisecs(False, "") > 60000 Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The unlock timeout has been reached.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                'check whether the workstation is already unlocked as a 'final check'
                                If mobjWin32Helper.IsWorkstationUnlocked() Then
                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Final check confirm the workstation is unlocked successfully. Setting (venmResponse = genmResponseCodes.Success).", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                    venmResponse = CType(cintSuccess, FOXEnum.genmResponseCodes)
                                Else
                                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Final check determined the workstation is still locked. Setting (venmResponse = genmResponseCodes.TimedOut).", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                    venmResponse = CType(cintTimedOut, FOXEnum.genmResponseCodes)
                                End If
                            Else
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .ReadResponseString().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                ' Below the limit, the value read here ends the loop as soon as it
                                ' is anything other than the waiting code.
                                venmResponse = objUnlockWorkstation.ReadResponseString()
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling .ReadResponseString() -> (venmResponse=" & venmResponse.ToString & ")", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                            End If

                            ' Checked on every pass after the sleep and the poll, so a break or
                            ' abort is noticed within about a second. Leaving early keeps the last
                            ' venmResponse, which is judged a failure below unless it is the
                            ' success code.
                            If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = FOXEnum.genmRunState.genmRunStateAborting Then
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "ABORTING the loop to await the unlock.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                Exit Do
                            End If
                        Loop
                        ' Exiting the loop, whether by response, timeout or abort, always leads to
                        ' ClearUnlockValues and then to the success check.
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER the loop to await the unlock.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)

                        'clear the variables containing the password from memory using the CUnlockWorkstation class
                        If objUnlockWorkstation IsNot Nothing Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE calling .ClearUnlockValues().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                            ' Runs after both normal and aborted loop exits. It does not run on
                            ' the missing-credential jump or after a runtime error, because those
                            ' reach L0 directly.
                            objUnlockWorkstation.ClearUnlockValues()
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER calling .ClearUnlockValues().", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                        End If

                        ' Only the success code counts. A timeout, an abort while still waiting,
                        ' or any other response code fails the action with the same generic
                        ' message, and blnReturn stays False.
                        If venmResponse <> cintSuccess Then
                            'unlock failed
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to unlock the workstation.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Unable to unlock the workstation.", False)
                        Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY unlocked the workstation.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)

                            'pause the action for the number of seconds provided in the [IntDelay] parameter
                            If intDelay > 0 Then
                                ' Uses a new timer instance for the settle pause. For example,
                                ' IntDelay 5 holds the action about 5 seconds after the unlock is
                                ' confirmed before returning True; 0 or less takes the Else branch
                                ' with no pause.
                                objProcessTimer = New FOXTimer.CHighPerformanceTimer
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE applying 'settle time' -> (intDelay=" & intDelay.ToString & ")", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                                objProcessTimer.Pause_Seconds(intDelay, 0)
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER applying 'settle time'", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                            Else
                                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "No 'settle time' applied.", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
                            End If

                            '.Unlock action should be successful at this point.
                            blnReturn = True

                            ' The application window is brought to the front only in edit mode
                            ' during a run, and only when that window is not minimized.
                            If mobjSessionSettings.OpMode = FOXEnum.genmOpMode.genmOpEDIT _
                                    AndAlso mobjRunSettings.Mode = FOXEnum.genmMode.genmModeRun _
                                    AndAlso Not mobjFTWin32API.IsIconic_API(mobjSessionSettings.FTAppHandle) Then
                                'as we have locked the workstation, restore the FT window to both show the lock screen (if applicable)
                                'and to enable the input of the password
                                mobjWin32Helper.ActivateWindow(mobjSessionSettings.FTAppHandle)
                            End If

                        End If

                    End If
                End If
            End If
        End If

L0:
        On Error Resume Next
        ' L0 is the common exit for success, failure, the missing-credential jump and the error
        ' handler. On Error Resume Next keeps a failure during cleanup or tracing from re-entering
        ' L1.
        objUnlockWorkstation = Nothing
        objProcessTimer = Nothing
        objKeyPress = Nothing
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Return -> (blnReturn=" & blnReturn & ")", 1, 0, False, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, True, False, -1)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 1, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, -1)
        ' Assigned after the final trace lines, so the traced value and the returned value are the
        ' same.
        Execute_Unlock = blnReturn
        Exit Function

L1:
        'An error has occurred
        intErrNumber = Err.Number
        ' Err is copied into locals before the trace and print calls, so both report the same
        ' number and text.
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 1, FOXEnum.genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Uses GoTo, not Resume, so execution never returns to the failing statement; the method
        ' goes straight to cleanup and returns the current blnReturn.
        GoTo L0

    End Function

    ''' <summary>
    ''' Executes the UnmapDrive action.
    ''' </summary>
    ''' <param name="objAction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Execute_UnmapDrive(ByRef objAction As FOXProject.CAction) As Boolean

        ' These defaults apply when the action lacks the matching property: an empty drive letter
        ' and a non-forced disconnect.
        Dim strDriveLetter As String = String.Empty
        Dim blnUnForceDisconnect As Boolean = False
        Dim strErrorText As String = String.Empty
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' The handler at L0 reports the error and resumes at the statement after the failing one,
        ' so the method carries on rather than stopping at the first error.
        On Error GoTo L0

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, -1)
        ' If the action or either helper is missing, the empty branch does nothing. The function
        ' returns its default of False, and no SetError is recorded.
        If objAction Is Nothing OrElse mobjWin32Helper Is Nothing OrElse mobjCore Is Nothing Then
        Else
            Execute_UnmapDrive = False

            'Retrieve action variables
            With objAction.ExtProp
                ' Both properties are optional, and each is read only when PropertyExists confirms
                ' it.
                If .PropertyExists("UNMAPDRIVELETTER") Then strDriveLetter = CStr(.Value("UNMAPDRIVELETTER"))
                If .PropertyExists("UNFORCEDISCONNECT") Then blnUnForceDisconnect = CBool(.Value("UNFORCEDISCONNECT"))
            End With

            With mobjCore
                ' Expands any codes inside the drive letter text before it reaches UnmapDrive, so
                ' the helper always gets the translated value.
                strDriveLetter = .TranslateEntireString(strDriveLetter)
            End With

            With mobjWin32Helper
                ' UnmapDrive fills strErrorText on failure, and that text becomes the SetError
                ' message; True is set only when UnmapDrive reports success.
                If Not .UnmapDrive(strDriveLetter, blnUnForceDisconnect, strErrorText) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, strErrorText, False)
                Else
                    Execute_UnmapDrive = True
                End If
            End With
        End If

        'Release memory
        On Error Resume Next
        ' Without mobjDiag there is nothing to trace, so the method returns here with whatever
        ' result it already set.
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorDefault, -1)
        Exit Function

' Sits after Exit Function, so it is reached only through the error handler. Resume Next then
' continues at the statement after the one that failed.
L0:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Executes the Unzip action.
    ''' </summary>
    Public Function Execute_Unzip(ByRef objAction As FOXProject.CAction) As Boolean

        On Error GoTo L1

        Dim strFileName As String
        Dim strExportPath As String
        Dim blnReturn As Boolean = False
        Dim intResult As Integer
        Dim venmDuplicateMode As FOXEnum.genmZipDuplicatesMode
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' All three values are looked up under property names supplied by mobjConst. The duplicate
        ' mode is cast straight to genmZipDuplicatesMode and passed through unchanged.
        With objAction.ExtProp()
            'retrieve variables
            strFileName = CStr(.Value(CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.const_ActionProperty_FileName))))
            strExportPath = CStr(.Value(CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.const_ActionProperty_ExportPath))))
            venmDuplicateMode = CType(.Value(CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.const_ActionProperty_DuplicateModeEx_NoIntDelay))), FOXEnum.genmZipDuplicatesMode)
        End With

        'translate the variables, in case they contain codes for System Folders e.g. C:\%downloads%\file.zip
        strFileName = mobjCore.TranslateEntireString(strFileName)
        ' The export path goes through the same translation as the file name, so both may contain
        ' folder codes.
        strExportPath = mobjCore.TranslateEntireString(strExportPath)

        ' UnzipAllFiles reports its outcome as a result code rather than raising an error; any
        ' code other than Success is mapped to a message below.
        intResult = mobjWin32Helper.UnzipAllFiles(strExportPath, strFileName, venmDuplicateMode)

        If intResult <> FOXEnum.genmWin32Error_Lib_UnZip.Success Then
            ' InvalidPath and FileNotFound are recorded as bad parameters. The remaining listed
            ' codes, and any unlisted value, are recorded as failures, and every branch leaves
            ' blnReturn False.
            Select Case intResult
                Case FOXEnum.genmWin32Error_Lib_UnZip.InvalidPath
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorBadParam, System.Reflection.MethodBase.GetCurrentMethod, "The specified directory was not found. Please ensure the directory exists.", False)
                Case FOXEnum.genmWin32Error_Lib_UnZip.FileNotFound
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorBadParam, System.Reflection.MethodBase.GetCurrentMethod, "The specified file was not found.", False)
                Case FOXEnum.genmWin32Error_Lib_UnZip.FileNotExtract
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "The specified zip file could not be extracted. Please ensure that the file is a valid "".zip"" file.", False)
                Case FOXEnum.genmWin32Error_Lib_UnZip.CustomError1
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "An error occurred while creating the export path directory.", False)
                Case FOXEnum.genmWin32Error_Lib_UnZip.CustomError2
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Duplicate files exist in the export path directory.", False)
                Case FOXEnum.genmWin32Error_Lib_UnZip.UnableToLoad
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "An unknown error has occurred while executing the zip action.", False)
                Case Else
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Unknown Error.", False)
            End Select
        ElseIf intErrNumber = 0 Then
            blnReturn = True
        End If

' Every path reaches L0 by falling through, including the path taken after the handler resumes
' from an error.
L0:
        On Error Resume Next
        Execute_Unzip = blnReturn
        Exit Function

L1:
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        ' Resume Next continues after the failing statement, so later steps run with whatever
        ' values the variables already hold. blnReturn starts as False and, once intErrNumber is
        ' set here, stays False.
        Resume Next

    End Function

    ''' <summary>
    ''' Executes the CloseApp, Logoff, Reboot and Shutdown Actions (all these Actions require reference to the CShutdown object)
    ''' This code is similar to the one in the Execute_VariousShutdownRoutines function of the NT Target
    ''' </summary>
    ''' <param name="objAction"></param>
    ''' <returns>False if an error occurred</returns>
    ''' <remarks></remarks>
    Public Function Execute_VariousShutdownRoutines(ByRef objAction As FOXProject.CAction) As Boolean

        ' Decides whether the action really acts, or only shows a message describing what it would
        ' have done.
        Dim blnRunProject As Boolean
        Dim blnParamSave, blnParamPrompt, blnForce As Boolean
        Dim strSaveOptionDescription As String = ""
        Dim strNoRunMessage As String = ""
        ' Created at the start of every call, even when the action only shows its message; it is
        ' released in L0.
        Dim ctlShutdown As FOXCore.CShutdown
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo L1

        blnRunProject = False

        'create the helper class that calls into the Win32DLL
        ctlShutdown = New FOXCore.CShutdown()

        With objAction.ExtProp()

            'read in the DO_NOT_RUN parameter
            '- this is to check whether the action code should actually be run or whether it should just store its expected actions
            If CInt(.Value(CStr(mobjConst.GetConst(FOXConstants.CConstants.genm.const_ActionProperty_DoNotRun)))) = -1 Then
                ' With DO_NOT_RUN at -1, the action acts only when the run state is Running; any
                ' other DO_NOT_RUN value always acts. For example, DO_NOT_RUN -1 outside a run
                ' shows a message and changes nothing.
                If mobjRunSettings.RunState = FOXEnum.genmRunState.genmRunStateRunning Then
                    'run the code
                    blnRunProject = True
                Else
                    'the botflow is not even running, why bother with this?
                    blnRunProject = False

                End If
            Else
                'run the code
                blnRunProject = True
            End If

            ' Maps SAVEOPTION to the save and prompt flags later passed to CloseProject and
            ' TerminateSession. A value outside the three cases leaves both flags False and the
            ' description empty.
            Select Case DirectCast(.Value("SAVEOPTION"), FOXEnum.genmCloseAppSaveOptions)
                Case FOXEnum.genmCloseAppSaveOptions.genmCloseAppSaveOptionsSave
                    blnParamSave = True
                    blnParamPrompt = False
                    strSaveOptionDescription = "Changes to the botflow would have been saved."
                Case FOXEnum.genmCloseAppSaveOptions.genmCloseAppSaveOptionsDontSave
                    blnParamSave = False
                    blnParamPrompt = False
                    strSaveOptionDescription = "Changes to the botflow would have been discarded."
                Case FOXEnum.genmCloseAppSaveOptions.genmCloseAppSaveOptionsPrompt
                    blnParamSave = False
                    blnParamPrompt = True
                    strSaveOptionDescription = "The user would have been prompted to save any changes to the botflow."
            End Select

            If Not blnRunProject Then
                '.botflow is not running!
                Select Case objAction.ActionType
                    Case FOXEnum.genmAction.genmActionCloseApp
                        strNoRunMessage = "This app would have been closed if the botflow was running." & vbNewLine & vbNewLine & strSaveOptionDescription
                    Case FOXEnum.genmAction.genmActionLogoff
                        strNoRunMessage = "This computer would have been logged off if the botflow was running." & vbNewLine & vbNewLine & strSaveOptionDescription
                    Case FOXEnum.genmAction.genmActionReboot
                        strNoRunMessage = "This computer would have been rebooted if the botflow was running." & vbNewLine & vbNewLine & strSaveOptionDescription
                    Case FOXEnum.genmAction.genmActionShutdown
                        strNoRunMessage = "This computer would have been shut down if the botflow was running." & vbNewLine & vbNewLine & strSaveOptionDescription
                End Select
                ' The message box uses the action's name as its caption. For an action type
                ' outside the four cases the message is empty. This path records no error, so the
                ' function returns True.
                MsgBox(strNoRunMessage, MsgBoxStyle.Information, mobjActionDefs.RetrieveActionNameFromActionType(objAction.ActionType))
            Else
                'Foxtrot today can be controlled by a Hub, and since the default behaviour in Hubbed scenario was to mark all records in the Data Table from the beginning
                'Folowing line is to mimic the above behaviour, BUT will only be executed if "Control By Hub" option is the current "Schedule for Repeat" option
                'Source bugid is SAM-867
                If CInt(.Value("MARKRECORDBEFORECLOSING")) = -1 Then
                    ' Records are marked only when MARKRECORDBEFORECLOSING is -1, the repeat
                    ' option is hub, and Repeat is on; marking starts at the current record
                    ' pointer.
                    If mobjRunSettings.RepeatOption = FOXEnum.genmRunRepeatOpt.genmRunRepeatHub Then
                        If mobjRunSettings.Repeat Then mobjDataEng.MarkRecords(mobjDataEng.CurRecPtr, 0, False)
                    End If
                End If

                ' FORCE is optional and defaults to False; it is passed unchanged to the log off,
                ' reboot and shutdown calls.
                If .PropertyExists("FORCE") Then blnForce = CBool(.Value("FORCE"))
                Select Case objAction.ActionType
                    Case FOXEnum.genmAction.genmActionCloseApp
                        ' Each case aborts the running project with its own abort condition before
                        ' closing anything, so the run stops before the project goes away.
                        mobjRunSettings.AbortRunningProject(FOXEnum.genmAbortCondition.genmAbortCondition_CloseApp)
                        'this part of the routine only executes in non-bot-mode
                        'in bot-mode, the procedure is executed in the form code
                        If Not (mobjSessionSettings.BotMode AndAlso mobjSessionSettings.ControlledByHub) Then
                            ' In bot mode under hub control this block is skipped, and the abort
                            ' above is the only effect of CloseApp in this method.
                            mobjProject.CloseProject(True, blnParamPrompt, blnParamSave, True, True)
                            'raise an event to terminate immediately with the options set above
                            RaiseEvent TerminateSession(blnParamPrompt, blnParamSave)
                        End If
                    Case FOXEnum.genmAction.genmActionLogoff
                        ' Unlike reboot and shutdown, log off does not check whether the
                        ' workstation is locked before aborting and closing the project.
                        mobjRunSettings.AbortRunningProject(FOXEnum.genmAbortCondition.genmAbortCondition_Logoff)
                        'close the botflow
                        mobjProject.CloseProject(True, blnParamPrompt, blnParamSave, True, True)
                        'log off the workstation
                        If Not ctlShutdown.LogOff(blnForce) Then
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Unable to log off the workstation.", False)
                            GoTo L0
                        End If
                    Case FOXEnum.genmAction.genmActionReboot
                        'force close the botflow right now because we are going to kill the workstation

                        'fails if the workstation is locked (the user needs to unlock it to check that all is well before we blow the whack out of it)
                        If Not mobjWin32Helper.IsWorkstationUnlocked Then
                            ' A locked workstation fails the reboot before AbortRunningProject or
                            ' CloseProject is called, so nothing is stopped or closed on this
                            ' path.
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "The '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.genmActionReboot) & "' Action failed because the workstation is locked.", False)
                            GoTo L0
                        Else
                            ' The order is abort, then close the project with the save options,
                            ' then request the reboot. A failed reboot request still leaves the
                            ' project aborted and closed.
                            mobjRunSettings.AbortRunningProject(FOXEnum.genmAbortCondition.genmAbortCondition_RestartWorkstation)
                            mobjProject.CloseProject(True, blnParamPrompt, blnParamSave, True, True)
                            'reboot the workstation
                            If Not ctlShutdown.Reboot(blnForce) Then
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Unable to reboot the workstation.", False)
                                GoTo L0
                            End If
                        End If
                    Case FOXEnum.genmAction.genmActionShutdown
                        'force close the botflow right now because we are going to kill the workstation
                        'fails if the workstation is locked (the user needs to unlock it to check that all is well before we blow the whack out of it)
                        If Not mobjWin32Helper.IsWorkstationUnlocked Then
                            ' Same lock check as the reboot case: a locked workstation fails
                            ' before the project is aborted or closed.
                            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "The '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.genmActionShutdown) & "' Action failed because the workstation is locked.", False)
                            GoTo L0
                        Else
                            ' The same order as reboot applies: abort, close the project, then
                            ' request the shutdown with the FORCE flag.
                            mobjRunSettings.AbortRunningProject(FOXEnum.genmAbortCondition.genmAbortCondition_ShutdownWorkstation)
                            mobjProject.CloseProject(True, blnParamPrompt, blnParamSave, True, True)
                            'shut down the workstation
                            If Not ctlShutdown.ShutDown(blnForce) Then
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, "Unable to shut down the workstation.", False)
                                GoTo L0
                            End If
                        End If
                End Select
            End If

        End With

        ' The GoTo L0 failure paths skip this line, and an error traced in L1 sets intErrNumber,
        ' so both return the default of False.
        If intErrNumber = 0 Then Execute_VariousShutdownRoutines = True

L0:
        On Error Resume Next
        ' Cleanup runs under On Error Resume Next, so a failure while releasing the helper cannot
        ' re-enter L1.
        If ctlShutdown IsNot Nothing Then ctlShutdown = Nothing
        Exit Function

L1:
        ' The handler resumes after the failing statement, so later steps such as CloseProject or
        ' the OS request can still run after an earlier error.
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Function

#End Region

End Class
