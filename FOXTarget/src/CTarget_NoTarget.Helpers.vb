' Zips a list of files and folders into one archive, checks whether the workstation-unlock action
' can run here, and compiles and runs script code as a separate executable. Execute_Zip reads the
' action's properties, expands tokens, then passes each entry to the Win32 helper in turn,
' updating the status text as it goes and stopping at the first failure status or at a user break.
' The two validators take three flags that name the calling context and set an alert on
' mobjRunSettings.Error_Action when a check fails. CompileExecuteCode and HandleDOSCommandOutput
' work as a pair. The first turns library lines into compiler references, builds and starts the
' exe at strSCRIPTPATH, and returns what was collected. The second receives each output line,
' turning SetVar lines into variable assignments and adding the rest to the shared
' mobjStringBuilder, which exists only while a run is in progress.
Imports FOXConstants.modConstants_Strings
Imports FOXWin32.modWin32_Registry
Imports FOXWin32.modWin32_Controls
Imports FOXConstants.modConstants_Numbers
Imports FOXConstants

Imports FOXCore.modCore_FoxKey
Imports FOXWin32API.modWin32API_Windows
Imports FOXWin32API.modWin32API_Registry
Imports FOXWin32API.modWin32API_SendMessage
Imports FOXWin32API.modWin32API_WindowsEx
Imports System.Reflection
Imports FOXConstants.modConstants_ProductInfo
Imports System.Text
Imports FOXCore
Imports FOXWin32
Imports FOXDiag

Partial Public Class CTarget_NoTarget



#Region "Constants"
    ''' <summary>
    ''' Evaluated once, when the class is first used. Every call to CompileExecuteCode writes its
    ''' compiled exe to this one path, and that call's Cleanup deletes the file again.
    ''' </summary>
    Private Shared ReadOnly strSCRIPTPATH As String = New FOXWin32.CWin32Helper().GetFoxtrotProgramDataFolder() & "ScriptTemp.exe"

    'Used to identify RPAEngine.SetVar function calls in code given to CompileExecuteCode
#End Region


#Region "Data Table Functions"

    ''' <summary>
    ''' Zips each ";"-separated entry of the ZIP property, file or folder, into one archive. Returns
    ''' True when the loop finishes or is stopped by the user. Any reported status error or runtime
    ''' error leaves it False.
    ''' </summary>
    Public Function Execute_Zip(ByRef objAction As FOXProject.CAction) As Boolean
        ' A runtime error anywhere below lands in ErrorHandler, which raises an alert and jumps
        ' back to Cleanup.
        On Error Goto ErrorHandler
        
        Dim objProps As FOXCore.CProperties
        Dim strFoldersToZip As String
        Dim strZipFile As String
        Dim blnOverwriteZip As Boolean
        Dim enmDuplicateMode As FOXEnum.genmZipDuplicatesMode
        Dim strCurrentFolder As String
        Dim blnIsDirectory As Boolean
        Dim intStatus As Integer
        Dim astrFoldersToZip() As String
        Dim i As Integer
        ' Passed to both zip helpers and shown to the user only when a helper returns status -1.
        Dim strDescription As String = String.Empty
        
        ' All four properties are read before tokens are expanded, and the property object is
        ' released at once.
        objProps = objAction.ExtProp
        strFoldersToZip = objProps.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.modConst_ActionPropNames_ZIP))
        strZipFile = objProps.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.modConst_ActionPropNames_ZIPFILE))
        ' Only a stored value of 2 means overwrite: "2" gives True, "0" or "1" gives False. A
        ' value that CInt cannot convert raises an error and goes to ErrorHandler.
        blnOverwriteZip = IIf(CInt(objProps.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.modConst_ActionPropNames_BACKUPSPECIFIEDFILES))) = 2, True, False)
        ' The stored property value is converted implicitly to the duplicate-mode enum and passed
        ' unchanged to each helper call.
        enmDuplicateMode = objProps.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.modConst_ActionPropNames_ZIPDUPLICATESMODE))
        objProps = Nothing

        ' Tokens are expanded before splitting, so one token can supply several ";"-separated
        ' entries.
        strFoldersToZip = mobjEngine_Tokens.TranslateEntireString(strFoldersToZip, False)
        strZipFile = mobjEngine_Tokens.TranslateEntireString(strZipFile, False)

        ' The old archive is deleted only when overwrite is chosen and the file exists. If the
        ' delete fails, the action stops before anything is zipped.
        If blnOverwriteZip And mobjWin32Helper.FileExists(strZipFile) Then
            If mobjWin32Helper.DeleteFile(strZipFile) = False Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "Error in attempting to overwrite the zip file.")
                GoTo Cleanup
            End If
        End If

        ' Split on an empty string still returns one empty entry, so the loop below always runs at
        ' least once.
        astrFoldersToZip = Split(strFoldersToZip, ";")

        ' For "C:\Data;C:\Notes.txt", UBound is 1 and the status reads "(1 of 2)" and then "(2 of
        ' 2)".
        For i = 0 To UBound(astrFoldersToZip)
            strCurrentFolder = astrFoldersToZip(i)
            ' Any entry that is not an existing file is treated as a folder, including a path that
            ' does not exist. ZipDirectory is then left to report status 1.
            blnIsDirectory = True

            ' FileExists decides file versus folder, so a folder path never makes this test true.
            If mobjWin32Helper.FileExists(strCurrentFolder) Then
                blnIsDirectory = False
            End If

            ' The folder is passed with a trailing backslash added.
            If blnIsDirectory Then

                'Tell about the progress.
                mobjRunSettings.UpdateExecutionStatus("Zipping Folder " & strCurrentFolder & " (" & i + 1 & " of " & UBound(astrFoldersToZip) + 1 & ")")
                'Zip a single Folder
                intStatus = mobjWin32Helper.ZipDirectory(strZipFile, strCurrentFolder & "\", False, enmDuplicateMode, strDescription)

                ' Status 1 to 3 and 5 map to fixed messages, and -1 adds strDescription. Any other
                ' value, such as 0, raises nothing and the loop moves to the next entry.
                Select Case intStatus
                    Case 1
                        ' Missing-path statuses are reported as ErrActionFailed, while the
                        ' zip-name, exception and duplicate statuses are reported as ErrAlert.
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrActionFailed, MethodInfo.GetCurrentMethod(), "The specified directory was not found. Please ensure the directory exists.")
                        GoTo Cleanup
                    Case 2
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrActionFailed, MethodInfo.GetCurrentMethod(), "The specified file was not found.")
                        GoTo Cleanup
                    Case 3
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), _
                                      "The specified zip file name could not be used. Please ensure that the file is a "".zip"" file.")
                        GoTo Cleanup
                    Case -1
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "An error occurred while performing the zip:" & vbCrLf & strDescription)
                        GoTo Cleanup
                    Case 5
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "A duplicate file within the zip archive was detected.")
                        GoTo Cleanup
                End Select
            Else
                'Is a File
                'Tell about the progress.
                mobjRunSettings.UpdateExecutionStatus("Zipping File " & strCurrentFolder & " (" & i + 1 & " of " & UBound(astrFoldersToZip) + 1 & ")")
                'Zip a single File
                intStatus = mobjWin32Helper.ZipFile(strZipFile, strCurrentFolder, False, enmDuplicateMode, strDescription)

                ' Same status mapping as the folder branch. Only the status 2 message differs,
                ' asking the user to make sure the file exists.
                Select Case intStatus
                    Case 1
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrActionFailed, MethodInfo.GetCurrentMethod(), "The specified directory was not found. Please ensure the directory exists.")
                        GoTo Cleanup
                    Case 2
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrActionFailed, MethodInfo.GetCurrentMethod(), "The specified file was not found. Please ensure the file exists.")
                        GoTo Cleanup
                    Case 3
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "The specified zip file name could not be used. Please ensure that the file is a "".zip"" file.")
                        GoTo Cleanup
                    Case -1
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "An error occurred while performing the zip:" & vbCrLf & strDescription)
                        GoTo Cleanup
                    Case 5
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), "A duplicate file within the zip archive was detected.")
                        GoTo Cleanup
                End Select

            End If


            ' Pumps pending window messages between entries, so a click on the break button can
            ' register before the check below.
            Application.DoEvents()

            ' Checked only after an entry has finished, so the entry in progress always completes.
            ' A break or stop still falls through to the True result.
            If mobjRunSettings.BreakButtonClicked OrElse mobjRunSettings.RunState = FOXEnum.genmRunState.Stopped Then
                Exit For
            End If
        Next

        'Report Success.
        Execute_Zip = True

' Reached on success, on a failure status and from ErrorHandler. The status text is cleared in
' every case, and errors here are ignored.
Cleanup:
        On Error Resume Next
        'Clear the Execution Status
        mobjRunSettings.UpdateExecutionStatus("")

        Exit Function
ErrorHandler:
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' The error number and text are copied before any logging call runs.
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'Log Error and raise Alert
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' The error is written to the trace log when tracing is on and to the diagnostic print
        ' log, then raised as an alert with the raw error text.
        modDiag.MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrDescription)
        ' Resume Cleanup skips the rest of the loop and the success assignment, so the result
        ' stays False.
        Resume Cleanup
    End Function

#End Region

#Region "System Functions"
    ''' <summary>
    ''' Returns True only when the user is a local admin and the reported status is not
    ''' UserIsStandardNoAdmin. Of the three flags, the first one that is True picks the message.
    ''' Only the opening-a-botflow case uses "botflow contains" wording. When all flags are False,
    ''' no alert is set but the result is still False.
    ''' </summary>
    Public Function ValidateAdminPrivilegesForUnlockWorkstation(ByVal blnExecutingUnlockAction As Boolean, _
                                                                ByVal blnCreatingUnlockAction As Boolean, _
                                                                ByVal blnOpeningScriptWithUnlockAction As Boolean) As Boolean
        On Error GoTo ErrorHandler

        ' Read only after IsLocalAdmin has returned True, to tell a process running with full
        ' admin rights from one running as a standard user.
        Dim objStatus As FOXWin32API.genmUserStatus
        Dim strErrorDescr As String

        ' Starts as False so that every failing branch, and any path through the error handler,
        ' returns False.
        ValidateAdminPrivilegesForUnlockWorkstation = False

        ' A user without local admin membership is told to log in with another profile, not to
        ' elevate.
        If Not (mobjWin32Helper.IsLocalAdmin(objStatus)) Then
            strErrorDescr = "The '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' action requires " & gstrPRODUCT_NAME_FOXTROT & " to be run with " & _
                            "Local Administrator privileges. " & vbCrLf & vbCrLf & _
                            "Please restart " & gstrPRODUCT_NAME_FOXTROT & " while logged in with a user profile that has Local Administrator privileges."
            If blnExecutingUnlockAction Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            ElseIf blnCreatingUnlockAction Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            ElseIf blnOpeningScriptWithUnlockAction Then
                strErrorDescr = "The botflow contains an '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' action which requires " & gstrPRODUCT_NAME_FOXTROT & " to be run with " & _
               "Local Administrator privileges." & vbCrLf & vbCrLf & _
               "Please restart " & gstrPRODUCT_NAME_FOXTROT & " while logged in with a user profile that has Local Administrator privileges."
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            End If
        Else
            ' The user is an admin but the status is standard, so this message asks the user to
            ' restart with 'Run As Administrator' rather than to use a different login.
            If objStatus = FOXWin32API.genmUserStatus.UserIsStandardNoAdmin Then
                strErrorDescr = "The '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' action requires " & gstrPRODUCT_NAME_FOXTROT & " to be run with " & _
                                "Administrator privileges." & vbCrLf & vbCrLf & _
                                "Please restart " & gstrPRODUCT_NAME_FOXTROT & " using the 'Run As Administrator' option."
                If blnExecutingUnlockAction Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                ElseIf blnCreatingUnlockAction Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                ElseIf blnOpeningScriptWithUnlockAction Then
                    strErrorDescr = "The botflow contains an '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' action which requires " & gstrPRODUCT_NAME_FOXTROT & " to be run with " & _
                   "Administrator privileges." & vbCrLf & vbCrLf & _
                   "Please restart " & gstrPRODUCT_NAME_FOXTROT & " using the 'Run As Administrator' option."
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                End If

            Else
                ValidateAdminPrivilegesForUnlockWorkstation = True
            End If
        End If

        ' The success path exits here without entering ErrorHandler.
        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' Unlike Execute_Zip, this handler raises no alert. It only logs.
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'Log Error and raise Alert
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        modDiag.MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Execution continues at the statement after the one that failed, so the function returns
        ' whatever value had been assigned to the result by then.
        Resume Next
    End Function
    ''' <summary>
    ''' Checks installation first and registration second, so a workstation without the files is
    ''' never told about registration. Flag handling and the result follow the same rules as the
    ''' admin check.
    ''' </summary>
    Public Function ValidateCredentialProviderForUnlockWorkstation(ByVal blnExecutingUnlockAction As Boolean, _
                                                                   ByVal blnCreatingUnlockAction As Boolean, _
                                                                   ByVal blnOpeningScriptWithUnlockAction As Boolean) As Boolean
        On Error GoTo ErrorHandler

        Dim strErrorDescr As String


        ' Stays False unless both checks pass.
        ValidateCredentialProviderForUnlockWorkstation = False

        ' Missing files take priority over every other message in this function.
        If Not mobjWin32Helper.IsFoxtrotCredentialProviderInstalled() Then
            strErrorDescr = "Your workstation is missing required files for the '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' Action to execute properly. " & _
                            "Please run the installation for the Foxtrot Unlocker to install the required files."
            If blnExecutingUnlockAction Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            ElseIf blnCreatingUnlockAction Then
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            ElseIf blnOpeningScriptWithUnlockAction Then
                strErrorDescr = "Your botflow contains an '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' Action. " & _
                                "Your workstation is missing required files for the '" & _
                                mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' Action to execute properly. " & _
                                "Please run the installation for the Foxtrot Unlocker to install the required files."

                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
            End If
        Else
            ' Reached only when the files are installed. The user is then asked to restart as a
            ' local administrator so the provider gets registered.
            If Not (mobjWin32Helper.IsFoxtrotCredentialProviderRegistered()) Then
                strErrorDescr = "The '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' Action cannot execute until the " & _
                                "Foxtrot Unlocker is registered with Windows. To do so, please restart " & gstrPRODUCT_NAME_FOXTROT & " while logged on as a User with local administrator rights."
                If blnExecutingUnlockAction Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                ElseIf blnCreatingUnlockAction Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                ElseIf blnOpeningScriptWithUnlockAction Then
                    strErrorDescr = "Your botflow contains an '" & mobjActionDefs.RetrieveActionNameFromActionType(FOXEnum.genmAction.WorkstationUnlock) & "' Action that cannot be executed " & _
                                    "until the Foxtrot Unlocker is registered with Windows. To do so, please restart " & gstrPRODUCT_NAME_FOXTROT & " while logged on as a User with local administrator rights."
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod(), strErrorDescr)
                End If
            Else
                ' Installed and registered is the only combination that returns True.
                ValidateCredentialProviderForUnlockWorkstation = True
            End If
        End If
        On Error Resume Next
        Exit Function
' Logs only and then resumes with the next statement, as in the admin check.
ErrorHandler:
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'Log Error and raise Alert
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        modDiag.MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' An error in either helper call leaves the result at the value it had when the error
        ' occurred.
        Resume Next
    End Function
#End Region

#Region "Script Functions"
    ''' <summary>
    ''' Given a string containing code and the language of the code, 
    ''' this function will attempt to compile the given code. In the event
    ''' of a successful compilation, this function will run the code, output
    ''' the results of the execution to a string builder, and then finally delete 
    ''' all temporary files pertaining to this execution. If the compilation fails,
    ''' this function will log an error and return the result of the compilation.
    ''' </summary>
    ''' <param name="strCode"></param>
    ''' <param name="intTimeout"></param>
    ''' <param name="strLanguage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CompileExecuteCode(ByVal strCode As String, ByVal intTimeout As Integer, ByVal strLanguage As String) As String
        ' Every exit path goes through Cleanup, so the exe is deleted and the handlers are removed
        ' whether the run succeeded, failed to compile, timed out or raised an error.
        On Error GoTo ErrorHandler
        'vars
        Dim blnResumeNext As Boolean = False
        Dim strExePath As String = String.Empty
        Dim strResult As String = String.Empty
        Dim astrLibraries() As String = Nothing
        Dim objCodeDom As System.CodeDom.Compiler.CodeDomProvider = Nothing
        Dim objCompilerParams As System.CodeDom.Compiler.CompilerParameters = Nothing
        Dim objCompilerResults As System.CodeDom.Compiler.CompilerResults = Nothing
        Dim objProcess As System.Diagnostics.Process = Nothing

        'log
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod)
        'compile
        'parse script code and get libraries
        astrLibraries = strCode.Split(vbLf)
        'add referenced assemblies as libraries
        objCompilerParams = New System.CodeDom.Compiler.CompilerParameters
        ' A line containing RPAEngine.LoadDll(, matched without regard to case, names a reference.
        ' For RPAEngine.LoadDll("C:\libs\a.dll"), the text between (" and the next ") is
        ' C:\libs\a.dll.
        For Each strLine As String In astrLibraries
            If strLine.ToUpper.Contains("RPAENGINE.LOADDLL(") Then
                Dim intStart As Integer = 0
                Dim strLibrary As String = String.Empty
                ' The search for (" is case-sensitive and takes the first occurrence on the line.
                ' The end is the first ") after it.
                intStart = strLine.IndexOf("(" + ChrW(34))
                strLibrary = strLine.Substring(intStart + 2, strLine.IndexOf(""")", intStart + 2) - intStart - 2)
                ' Only names containing a backslash are checked on disk. A bare name such as
                ' System.Data.dll goes straight to the compiler, which resolves it itself.
                If strLibrary.Contains("\") Then
                    ' A missing DLL stops the run before anything is compiled, and the function
                    ' returns an empty string.
                    If System.IO.File.Exists(strLibrary) = False Then
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod, _
                                                   String.Format("The .dll file {0}{1}{2} does not exist. Please check the path and file name.", _
                                                                 ChrW(34), strLibrary, ChrW(34)))
                        GoTo Cleanup
                    End If
                End If
                objCompilerParams.ReferencedAssemblies.Add(strLibrary)
                ' The LoadDll line is removed from the source so it is not compiled as code.
                ' Splitting on vbLf alone leaves any vbCr on strLine, so the match also covers
                ' CRLF text.
                strCode = strCode.Replace(strLine & vbLf, "")
                intStart = Nothing : strLibrary = Nothing
            End If
        Next
        'build assembly
        strExePath = strSCRIPTPATH

        ' The script is compiled to a standalone exe at the shared path, not loaded into this
        ' process.
        objCompilerParams.GenerateExecutable = True
        objCompilerParams.OutputAssembly = strExePath
        'create compiler provider
        objCodeDom = System.CodeDom.Compiler.CodeDomProvider.CreateProvider(strLanguage)
        objCompilerResults = objCodeDom.CompileAssemblyFromSource(objCompilerParams, strCode)

        ' The Errors collection holds warnings as well as errors, so a count above zero alone does
        ' not stop the run.
        If objCompilerResults.Errors.Count > 0 Then
            'failed to compile
            For Each objError As System.CodeDom.Compiler.CompilerError In objCompilerResults.Errors
                If objError.IsWarning Then Continue For
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod, _
                    "Line number " & ChrW(34) & objError.Line & ChrW(34) & " failed to compile, error number: " & ChrW(34) & _
                    objError.ErrorNumber & ChrW(34) & Environment.NewLine & Environment.NewLine & _
                        "Error message: " & ChrW(34) & objError.ErrorText & ChrW(34))
                ' Leaving the loop here means only the first compiler error is reported. The
                ' function then returns an empty string. Warnings alone let the script run.
                GoTo Cleanup
            Next
        End If

        'build string builder
        mobjStringBuilder = New System.Text.StringBuilder()
        'help define variables set inside executed script
        objProcess = New System.Diagnostics.Process()

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE setting .objProcess properties.")
        ' Redirecting stdout and stderr requires UseShellExecute to be False, and CreateNoWindow
        ' keeps the console from showing.
        With objProcess
            .StartInfo.FileName = strExePath
            .StartInfo.RedirectStandardOutput = True
            .StartInfo.RedirectStandardError = True
            .StartInfo.UseShellExecute = False
            .StartInfo.CreateNoWindow = True
        End With
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER setting .objProcess properties.")

        'execute exe and read results
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE connecting .objProcess event handlers.")
        With objProcess
            ' Both streams share one handler and one builder, so the returned text mixes stdout
            ' and stderr in the order the events arrive. These events are raised on threads other
            ' than the caller's, so the handler locks the builder while it appends.
            AddHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
            AddHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
        End With
        ' From here on, Cleanup knows the handlers are attached and must detach them if an error
        ' skips the normal removal below.
        blnResumeNext = True

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER connecting .objProcess event handlers.")

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE starting .objProcess.")
        ' Asynchronous reading can only begin after Start. Lines from the script produced before
        ' that point are buffered by the pipe, not lost.
        objProcess.Start()
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER starting .objProcess.")

        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE reading .objProcess output.")
        ' From this call on, each line written by the script raises an event that calls
        ' HandleDOSCommandOutput.
        objProcess.BeginOutputReadLine()
        objProcess.BeginErrorReadLine()
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER reading .objProcess output.")

        'check if process threw an error
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE .objProcess complete.")
        ' intTimeout is in milliseconds, so 30000 is reported as 30 seconds. A value of -1 waits
        ' without limit. On timeout the script is stopped and the result stays empty.
        If objProcess.WaitForExit(intTimeout) = False Then
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), 0, "The execution timed out as it took more than " & intTimeout / 1000.0 & " seconds.")
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ErrAlert, MethodInfo.GetCurrentMethod, "The execution timed out as it took more than " & intTimeout / 1000.0 & " seconds.")
            ' Kill is followed by an unbounded wait so the process has ended before Cleanup tries
            ' to delete its exe.
            objProcess.Kill()
            objProcess.WaitForExit()
            GoTo Cleanup
        Else
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER .objProcess complete.")
            ' The timed wait can return before the redirected output has all been read.
            objProcess.WaitForExit()
        End If

        'cleans
        With objProcess
            ' Read only after the process has exited, so the builder holds every line. Trim
            ' removes the final line break added by AppendLine.
            strResult = mobjStringBuilder.ToString
            strResult = strResult.Trim

            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE disconnecting .objProcess event handlers.")
            RemoveHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
            RemoveHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
            ' Resetting the flag stops Cleanup from removing the handlers a second time.
            blnResumeNext = False
            If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER disconnecting .objProcess event handlers.")
        End With

' The result is set first, so it holds script output, an empty string after a compile failure,
' missing DLL or timeout, or the "Error n:" text set by ErrorHandler.
Cleanup:
        'cleans
        On Error Resume Next
        'done
        CompileExecuteCode = strResult

        ' True only when an error or timeout jumped here after the handlers were attached and
        ' before the normal removal.
        If blnResumeNext Then
            With objProcess
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "BEFORE disconnecting .objProcess event handlers.")
                RemoveHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
                RemoveHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
                blnResumeNext = False
                If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "AFTER disconnecting .objProcess event handlers.")
            End With
        End If

        'dispose objects
        If Not objProcess Is Nothing Then objProcess.Close()
        
        ' After the references are released, the builder is cleared and the compiled exe is
        ' deleted if it still exists, so the next call starts with a new file.
        objCodeDom = Nothing
        objCompilerParams = Nothing
        objCompilerResults = Nothing
        objProcess = Nothing
        'nullify string builder
        mobjStringBuilder = Nothing
        'delete exe if still there
        If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(strExePath) Then Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(strExePath)

        'log
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod)
        End If

        Exit Function
' Entered for any runtime error between the start of the function and Cleanup.
ErrorHandler:
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' The error is also written into strResult, so the caller receives the error text as the
        ' script output.
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        'Log Error and raise Alert
        strResult = "Error " & Err.Number & ": " & Err.Description
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        modDiag.MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Raised as an unexpected error rather than an alert, unlike the compile and timeout
        ' failures above.
        mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, MethodInfo.GetCurrentMethod())
        GoTo Cleanup
    End Function
    ''' <summary>
    ''' This handler runs when data output is received from
    ''' the Data receive events enabled by this module
    ''' and then adds that information to the string builder
    ''' implemented in the CompileExecuteCode function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="objOutput"></param>
    ''' <remarks></remarks>
    Private Sub HandleDOSCommandOutput(ByVal sender As Object, ByVal objOutput As System.Diagnostics.DataReceivedEventArgs)
        ' Runs on a thread other than the one that called CompileExecuteCode, once per line from
        ' either stream.
        On Error GoTo ErrorHandler
        'log
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod)
        ' The line text is traced before any filtering, so SetVar lines also appear in the trace
        ' log.
        If Not mobjDiag Is Nothing Then
            ' Each stream ends with an event whose Data is Nothing. Those events add nothing and
            ' go straight to Cleanup.
            If mobjDiag.IsTraceOn AndAlso objOutput.Data IsNot Nothing Then
                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod, "Command output recieved: " & objOutput.Data)
            End If
        End If
        'cut if no data
        If objOutput.Data Is Nothing Then GoTo Cleanup
        'if RPAEngine setvar called, then assign the variable
        'otherwise, place data to string builder
        If objOutput.Data.StartsWith(strFUNCTION_SETVAR) Then
            ' For a line such as <prefix>(Total, 42), the name is the trimmed text between the
            ' first "(" and the next comma, giving Total. The value runs from the first comma to
            ' the next ")", giving 42.
            Dim intStart As Integer = 0
            Dim strVariable As String = String.Empty
            Dim strValue As String = String.Empty
            intStart = objOutput.Data.IndexOf("(")
            strVariable = objOutput.Data.Substring(intStart + 1, objOutput.Data.IndexOf(",", intStart + 1) - intStart - 1).Trim
            ' A value that contains its own ")" is cut at the first one, and a value containing a
            ' comma keeps everything after the first comma.
            intStart = objOutput.Data.IndexOf(",")
            strValue = objOutput.Data.Substring(intStart + 1, objOutput.Data.IndexOf(")", intStart + 1) - intStart - 1).Trim
            ' An unknown name is never created. An error line is added to the returned output
            ' instead, so the caller sees the failure in the result text.
            If mobjVariables.VariableExists(strVariable) = False Then
                System.Threading.Monitor.Enter(mobjStringBuilder)
                mobjStringBuilder.AppendLine("ERROR! The specified variable does not exist: " + strVariable)
                System.Threading.Monitor.Exit(mobjStringBuilder)
            Else
                ' A SetVar line that is handled changes the variable directly and never appears in
                ' the returned output.
                mobjVariables.SetVariableValue(strVariable, strValue, True)
            End If
            intStart = Nothing : strVariable = Nothing : strValue = Nothing
        Else
            ' Ordinary lines from both streams go into the one builder in the order each event
            ' takes the lock.
            System.Threading.Monitor.Enter(mobjStringBuilder)
            mobjStringBuilder.AppendLine(objOutput.Data)
            System.Threading.Monitor.Exit(mobjStringBuilder)
        End If
' Reached when Data is Nothing, and after every line has been handled.
Cleanup:
        'log
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod)
        End If

        Exit Sub
' Logs only, because this runs on an event thread while CompileExecuteCode is still waiting for
' the process.
ErrorHandler:
        'Log Error
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        intErrNumber = Err.Number
        strErrDescription = Err.Description
        ' The extra argument 1 is passed to AddTraceErr only in this handler. The other handlers
        ' in this class part call it without it.
        If Not mobjDiag Is Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription, 1)
        modDiag.MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Continues with the statement after the failing one, so one bad line does not stop later
        ' output from being collected.
        Resume Next
    End Sub
#End Region


End Class
