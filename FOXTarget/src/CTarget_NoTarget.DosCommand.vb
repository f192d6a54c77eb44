' Runs four kinds of project actions that need no target: a shell command run through cmd.exe, an
' HTTP download, a drive-existence check and a copy of a lookup list. Each method reads its
' settings from the action's extended properties and expands expressions in the text settings
' through a token translator. It then checks the settings and reports problems through
' mobjRunSettings.Error_Action.SetError instead of throwing. Results go to project variables, a
' text file, a field of the current data record or the project's lookup lists. The command method
' is the only one that uses the class field mobjStringBuilder: it creates a new one before
' starting the process, reads the collected output from it and sets it to Nothing in cleanup.
Imports FOXDiag
Imports FOXEncryption
Imports FOXEnum
Imports FOXWin32
Imports Microsoft.Win32
Imports System.Environment
Imports System.IO
Imports System.Net
Imports System.ServiceProcess
Imports System.Text
Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "NOTARGET - ACTION - DOSCommand"
    ''' <summary>
    ''' Runs the command in a hidden cmd.exe and waits up to the configured number of seconds.
    ''' Output is optionally saved to a variable. Every exit path, including the early GoTo exits,
    ''' passes through TidyUpAndExit, so event handlers are detached and the status line is reset.
    ''' Runtime errors jump to ErrorHandler, which logs the error and resumes at the statement after
    ''' the one that failed.
    ''' </summary>
    Public Sub Execute_DOSCommand(ByRef objAction As FOXProject.CAction)
        Dim strOutput As String = String.Empty
        Dim strCommand As String = String.Empty
        Dim strTimeOut As String = String.Empty
        Dim intTimeOut As Integer = 0
        Dim objProcess As Process = Nothing
        ' Tracks whether the two data handlers are attached, so cleanup removes them only once and
        ' only if they were added.
        Dim isOutputDataReceiverHandlerAdded As Boolean = False
        Dim bolDoSaveOutput As Boolean = False
        Dim strCommandOutputDestination As String = String.Empty

        On Error GoTo ErrorHandler

        With objAction
            ' Returns without doing anything when the action is not a DOS command action. The
            ' status update is skipped, but cleanup still resets the status to empty.
            If .ActionType <> FOXEnum.GenmActionType.mintActionType_DOSCommand Then GoTo TidyUpAndExit
            'the first thing to do is to set the proper view and do the logging
            mobjRunSettings.UpdateExecutionStatus("Running DOS Command...")
            'we also need to translate the expressions found in the Command and TimeOut fields
            With .ExtProp
                If .PropertyExists("DOSCOMMANDCOMMAND") Then
                    strCommand = CType(.Value("DOSCOMMANDCOMMAND"), String)
                    ' The command text is expanded through the token engine before it is used. A
                    ' property that is missing leaves it empty, which is rejected further down.
                    strCommand = mobjEngine_Tokens.TranslateEntireString(strCommand, False, False)
                End If
                If .PropertyExists("DOSCOMMANDTIMEOUT") Then
                    strTimeOut = CType(.Value("DOSCOMMANDTIMEOUT"), String)
                    strTimeOut = mobjEngine_Tokens.TranslateEntireString(strTimeOut, False, False)
                Else
                    ' With no timeout property, this default is later treated as seconds. It
                    ' becomes 10000 * 1000 = 10,000,000 ms, which is about 2.8 hours.
                    strTimeOut = "10000"
                End If
                If .PropertyExists("DOSCOMMANDSAVERESULT") Then bolDoSaveOutput = CType(.Value("DOSCOMMANDSAVERESULT"), Boolean)
                If .PropertyExists("DOSCOMMANDSAVERESULTTO") Then
                    strCommandOutputDestination = CType(.Value("DOSCOMMANDSAVERESULTTO"), String)
                    strCommandOutputDestination = mobjEngine_Tokens.TranslateEntireString(strCommandOutputDestination, False, False)
                End If
            End With
            'in here we check the timeout value as it needs to be numeric in order for the code to work.
            If Not IsNumeric(strTimeOut) Then
                'log the fact that it is an error
                If mobjDiag IsNot Nothing Then
                    ' An expression that expands to text such as "abc" or "" fails IsNumeric. The
                    ' action is marked with a general error and the command never runs.
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The selected timeout value """ & strTimeOut & """ is not numeric")
                End If
                'change the execution status to indicate the error found
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The selected timeout value """ & strTimeOut & """ is not numeric.", False)
                GoTo TidyUpAndExit
            End If
            'if we get this far then it is numeric so let us populate the integer so that we can use it later
            intTimeOut = CType(strTimeOut, Integer)
            'next step is to convert the seconds to milliseconds
            intTimeOut = intTimeOut * 1000
            ' The command is checked only after the timeout, so a bad timeout is reported first
            ' when both settings are wrong.
            If strCommand = "" Then
                'log the fact that it is an error
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The command field is empty")
                End If
                'change the execution status to indicate the error found
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The command field is empty.", False)
                GoTo TidyUpAndExit
            End If

            'if we get this far then we are just about ready to execute the command
            mobjStringBuilder = New System.Text.StringBuilder()

            ' The process object is created only after all validation has passed. The early exits
            ' above therefore leave objProcess as Nothing, and cleanup skips Close.
            objProcess = New Process()
            With objProcess
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE setting .objProcess properties.")
                End If
                ' The /c switch makes cmd.exe run the command and then end, so the process exits
                ' once the command finishes and WaitForExit can return.
                .StartInfo.Arguments = "/c " & strCommand
                .StartInfo.FileName = "cmd.exe"
                .StartInfo.RedirectStandardOutput = True
                .StartInfo.RedirectStandardError = True
                .StartInfo.UseShellExecute = False
                .StartInfo.CreateNoWindow = True
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER setting .objProcess properties.")
                End If
                'now let us set the event handlers
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE connecting .objProcess event handlers.")
                End If
                ' Standard output and standard error go to the same handler, so error lines end up
                ' in the same collected text as normal output.
                AddHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
                AddHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
                ' The flag is set only after both handlers are attached. An error between the two
                ' AddHandler calls would still leave the flag False.
                isOutputDataReceiverHandlerAdded = True
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER connecting .objProcess event handlers.")
                End If
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE starting .objProcess.")
                End If
                .Start()
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER starting .objProcess.")
                End If
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE reading .objProcess output.")
                End If
                ' The asynchronous reads must start after Start. They drain both pipes while the
                ' process runs, so a command with a lot of output cannot fill a pipe buffer and
                ' stall before the wait ends.
                .BeginOutputReadLine()
                .BeginErrorReadLine()
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER reading .objProcess output.")
                End If
                'if we get this far then we are going to let the execution go by itself
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE .objProcess complete.")
                End If
                ' WaitForExit returns False when the wait runs out. The process is then stopped
                ' here, and Close in the cleanup only releases this object's handle to it.
                If Not .WaitForExit(intTimeOut) Then
                    'log the fact that it is an error
                    If mobjDiag IsNot Nothing Then
                        ' The timeout is converted back to seconds for the message. For example,
                        ' 30000 ms / 1000.0 gives "30".
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The execution timed out as it took more than " & CType(intTimeOut / 1000.0#, String) & " seconds.")
                    End If
                    'change the execution status to indicate the error found
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The execution timed out as it took more than " & CType(intTimeOut / 1000.0#, String) & " seconds.", False)
                    ' The process is killed only on the timeout path. The GoTo then skips reading
                    ' the output, so nothing is saved for a command that timed out.
                    .Kill()
                    GoTo TidyUpAndExit
                End If
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER .objProcess complete.")
                End If
                ' The timed wait can return before the redirected output has all been read.
                .WaitForExit()
            End With

            ' The collected text is read only after the unbounded wait. Leading and trailing
            ' whitespace, including the final line break, is trimmed before any comparison or
            ' saving.
            strOutput = mobjStringBuilder.ToString()
            strOutput = strOutput.Trim()

            With objProcess
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .objProcess event handlers.")
                End If
                ' The handlers are removed here and the flag is cleared, so cleanup does not
                ' remove them a second time on the normal path.
                RemoveHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
                RemoveHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
                isOutputDataReceiverHandlerAdded = False
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .objProcess event handlers.")
                End If
            End With

            'NOW IS THE TIME WHEN WE NEED TO PROECESS THE OUTPUT

            If Not bolDoSaveOutput AndAlso strOutput = String.Format("'{0}' is not recognized as an internal or external command," & vbCrLf & "operable program or batch file.", strCommand) Then
                'in this case, we found that the command was not found so we need to deal with it
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_ExecutionError, System.Reflection.MethodBase.GetCurrentMethod, "An error occurred while executing the command:" & vbCrLf & vbCrLf & String.Format("'{0}' is not recognized as an internal or external command, operable program or batch file.", strCommand), False)
            ElseIf bolDoSaveOutput Then

                ' When saving is on, the destination must name an existing variable. Otherwise a
                ' variable-not-found error carries the destination name, and the output is
                ' dropped.
                If Not mobjVariables.VariableExists(strCommandOutputDestination) Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strCommandOutputDestination, False)
                Else
                    ' Stores the trimmed output, which can be an empty string if the command
                    ' printed nothing.
                    Call mobjProject.Variables.SetVariableValue(strCommandOutputDestination, strOutput)
                End If

            End If

        End With

' Reached by the normal path and by every GoTo exit. On Error Resume Next lets each cleanup step
' run even if an earlier one fails.
TidyUpAndExit:
        On Error Resume Next
        ' Now lets check to see if the event handler has been installed.
        If isOutputDataReceiverHandlerAdded Then
            ' This block removes the handlers only when the normal path did not already remove
            ' them, for example after a timeout.
            With objProcess
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BEFORE disconnecting .objProcess event handlers.")
                End If
                RemoveHandler .OutputDataReceived, AddressOf HandleDOSCommandOutput
                RemoveHandler .ErrorDataReceived, AddressOf HandleDOSCommandOutput
                isOutputDataReceiverHandlerAdded = False
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "AFTER disconnecting .objProcess event handlers.")
                End If
            End With
        End If
        If Not objProcess Is Nothing Then
            ' Close releases the Process object's resources. It runs whether or not the process
            ' was killed.
            objProcess.Close()
        End If
        objProcess = Nothing
        ' Drops the shared builder so no output from this run stays on the instance.
        mobjStringBuilder = Nothing
        'reset the status
        mobjRunSettings.UpdateExecutionStatus("")
        Exit Sub
ErrorHandler:
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        ' Resume Next continues at the statement after the one that failed, so later steps,
        ' including cleanup, still run after an error.
        Resume Next
    End Sub
#End Region

#Region "NOTARGET - ACTION - DownloadHTML"
    ''' <summary>
    ''' Downloads a URL as text and appends it to a .txt file or stores it in a variable. Download
    ''' failures are not thrown: they leave the output empty, which is then reported as "no output".
    ''' The outer Finally closes any file writer and logs a trace exit on every path, including the
    ''' early Exit Sub returns.
    ''' </summary>
    Public Sub Execute_DownloadHTML(ByRef objAction As FOXProject.CAction)

        Dim strURL As String = String.Empty
        ' Assigning Nothing gives the enum its default zero value. This value is kept when the
        ' save-to property is missing.
        Dim enmSaveTo As GenmDownloadHTMLSaveTo = Nothing
        Dim strSaveToLocation As String = String.Empty
        Dim strVarData As String = String.Empty
        Dim strOutput As String = String.Empty
        Dim objHTTPRequest As HttpWebRequest = Nothing
        Dim objHTTPResponse As HttpWebResponse = Nothing
        Dim objStreamReader As StreamReader = Nothing
        Dim objEncoding As Encoding = Nothing
        Dim objStreamWriter As StreamWriter = Nothing

        Try

            With objAction.ExtProp
                If .PropertyExists("DOWNLOADHTMLURL") Then
                    strURL = CType(.Value("DOWNLOADHTMLURL"), String)
                    strURL = mobjEngine_Tokens.TranslateEntireString(strURL, False, False)
                End If
                If .PropertyExists("DOWNLOADHTMLSAVETO") Then enmSaveTo = CType(.Value("DOWNLOADHTMLSAVETO"), GenmDownloadHTMLSaveTo)
                ' The save location is read raw here. It is trimmed and expanded only inside the
                ' file or variable branch that uses it.
                If .PropertyExists("DOWNLOADHTMLSAVETOSTRING") Then strSaveToLocation = CType(.Value("DOWNLOADHTMLSAVETOSTRING"), String)
            End With

            If strURL.ToString = "" Then
                'log the fact that it is an error
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_URL"))
                End If
                'change the execution status to indicate the error found
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_URL"), False)
                Exit Sub
            End If

            Try
                ' TryCast gives Nothing when the URL scheme does not produce an HttpWebRequest.
                ' The next line then throws, and the inner Catch turns that into empty output.
                objHTTPRequest = TryCast(WebRequest.Create(strURL), System.Net.HttpWebRequest)
                ' KeepAlive False asks for the connection to be closed after this single response,
                ' instead of being kept for reuse.
                objHTTPRequest.KeepAlive = False
                objHTTPResponse = TryCast(objHTTPRequest.GetResponse(), System.Net.HttpWebResponse)
                objEncoding = System.Text.Encoding.UTF8
                objStreamReader = New System.IO.StreamReader(objHTTPResponse.GetResponseStream(), objEncoding)
                strOutput = objStreamReader.ReadToEnd()
                objStreamReader.Close()
                'if we have go this far then we got to have closed everythign perfectly
                'therefore we will close down the objects
                objHTTPResponse.Close()
            Catch ex As Exception
                strOutput = ""
            Finally
                'now we just have to check if the object has been set to nothing or not
                If objStreamReader IsNot Nothing Then objStreamReader.Close()
                If objHTTPResponse IsNot Nothing Then objHTTPResponse.Close()
                objHTTPResponse = Nothing
            End Try

            ' An empty body from a successful request is treated the same as a failed download.
            If strOutput = "" Then 'nothing has been returned and we need to deal with it
                'log the fact that it is an error
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_NOOUTPUT"))
                End If
                'change the execution status to indicate the error found
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_NOOUTPUT"), False)
                Exit Sub
            End If

            'if we get this far then we have aquired what we are after and now we have to save it
            If enmSaveTo = GenmDownloadHTMLSaveTo.Genm_DownloadHTMLSaveTo_File Then
                strSaveToLocation = mobjEngine_Tokens.TranslateEntireString(strSaveToLocation.Trim, False, False)
                ' A location that is empty after trimming and token expansion stops the action
                ' with the file error message.
                If strSaveToLocation = String.Empty Then
                    'log the fact that it is an error
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_FILE"))
                    End If
                    'change the execution status to indicate the error found
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_FILE"), False)
                    Exit Sub
                End If
                'check to see if it is a valid filename
                If Not mobjWin32Helper.IsValidPath(strSaveToLocation) Then
                    'log the fact that it is an error
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_FILENAMEINVALID"))
                    End If
                    'change the execution status to indicate the error found
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_FILENAMEINVALID"), False)
                    Exit Sub
                End If
                'we need to ensure that the extension is TXT
                If FileIO.FileSystem.GetFileInfo(strSaveToLocation).Extension.Trim.ToUpper <> ".TXT" Then

                    'log the fact that it is an error
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_INVALIDEXTENSION"))
                    End If
                    'change the execution status to indicate the error found
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_INVALIDEXTENSION"), False)
                    Exit Sub
                End If

                ' The second argument, True, opens the file for appending. Each run adds the page
                ' plus a line break to the end of an existing file instead of replacing it.
                objStreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strSaveToLocation, True, objEncoding)
                Call objStreamWriter.WriteLine(strOutput)
                objStreamWriter.Close()

            ElseIf enmSaveTo = GenmDownloadHTMLSaveTo.Genm_DownloadHTMLSaveTo_Variable Then

                ' The variable branch repeats the trim-and-expand step, so the variable name can
                ' itself come from an expression.
                strSaveToLocation = mobjEngine_Tokens.TranslateEntireString(strSaveToLocation.Trim, False, False)
                If strSaveToLocation = String.Empty Then
                    'log the fact that it is an error
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_VARIABLE"))
                    End If
                    'change the execution status to indicate the error found
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("ERRMSG_ACTION_DOWNLOADHTML_VARIABLE"), False)

                    Exit Sub
                End If
                'check to see if the variable exists or not

                If Not mobjVariables.VariableExists(strSaveToLocation) Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strSaveToLocation, False)
                    Exit Sub
                End If
                mobjVariables.SetVariableValue(strSaveToLocation, strOutput)

            End If

        Catch ex As Exception
            ' In Visual Basic, the Err object reflects the caught exception, so its number and
            ' description are logged and printed here.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            End If
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Finally
            If objStreamWriter IsNot Nothing Then objStreamWriter.Close()
            objHTTPResponse = Nothing
            strOutput = Nothing
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
            End If
        End Try
    End Sub
#End Region

#Region "NOTARGET - ACTION - DriveExists"
    ''' <summary>
    ''' Checks whether a drive exists and writes the outcome to the variable or record field named
    ''' by the action's destination token. The function's own return value is set to False and never
    ''' changed, so callers get False whatever the outcome; the real result is in the destination.
    ''' </summary>
    Public Function Execute_DriveExists(ByRef objAction As FOXProject.CAction) As Boolean
        On Error GoTo errorhandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If
        ' Without the action, the Win32 helper or the token engine, the method goes straight to
        ' cleanup and returns the default False.
        If objAction Is Nothing OrElse mobjWin32Helper Is Nothing OrElse mobjEngine_Tokens Is Nothing Then 'something that really should not happen but you never know
            GoTo TidyUpAndExit
        End If
        'if we get to this point then we are ready to take the information from the pbject and
        Execute_DriveExists = False
        'if we get here then let us see if we can get the drive letter
        Dim strDriveLetter As String = String.Empty
        Dim strPath As String = String.Empty
        Dim strResult As String = String.Empty
        Dim strVariableName As String = String.Empty
        ' Starts at -1 so that, if GetInfoFromToken does not set a type, the Select below falls
        ' into Case Else and reports an invalid destination.
        Dim enmTokenType As FOXEnum.GenmTokenType = -1
        Dim strResultLocation As String = String.Empty
        Dim strDummy1 As String = String.Empty
        Dim strDummy2 As String = String.Empty
        With objAction.ExtProp
            If .PropertyExists("DRIVEEXISTS_LETTER") Then strDriveLetter = .Value("DRIVEEXISTS_LETTER")
            If .PropertyExists("DRIVEEXISTS_SENDRESULTO") Then
                strResultLocation = CType(.Value("DRIVEEXISTS_SENDRESULTO"), String)
                ' The destination text is reduced by the token engine to its last token.
                ' GetInfoFromToken then splits that token into a name and a token type.
                strResultLocation = mobjEngine_Tokens.TranslateDownToLastToken(strResultLocation)
            End If
        End With

        With mobjEngine_Tokens
            ' The drive letter is expanded only here, after both properties have been read.
            strDriveLetter = .TranslateEntireString(strDriveLetter, False, False)
            Call .GetInfoFromToken(strResultLocation, strVariableName, strDummy1, strDummy2, enmTokenType)
        End With

        Dim bolResult As Boolean = False

        With mobjWin32Helper
            If .DriveExists(strDriveLetter, strResult) Then bolResult = True
        End With

        ' The destination's token type decides how the Boolean is stored: a variable takes it
        ' directly, while a field converts it according to the field's type code.
        Select Case enmTokenType
            Case GenmTokenType.Genm_TokenType_Variable
                If mobjVariables Is Nothing Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strVariableName, False)
                    Exit Select
                End If
                If Not mobjVariables.VariableExists(strVariableName) Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod, strVariableName, False)
                    Exit Select
                End If
                ' SetVariableValue reports failure through its return value. Failure is turned
                ' into a general error rather than an exception.
                If Not mobjVariables.SetVariableValue(strVariableName, bolResult) Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "FAILED to save the result to the Variable.", False)
                    Exit Select
                End If
            Case GenmTokenType.Genm_TokenType_Field
                'this is only valiud in case this is an adaper or datastore
                If mobjDataEng.RecIsNothing Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_DOMTargetEmpty, System.Reflection.MethodBase.GetCurrentMethod, "", False)
                    Exit Select
                End If
                If Not mobjDataEng.FieldExists(strVariableName) Then
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_FieldNotFound, System.Reflection.MethodBase.GetCurrentMethod, strVariableName, False)
                    Exit Select
                End If
                If mobjDataEng.IsProtectedField(strVariableName) Then
                    ' The language text carries a "~#1" placeholder, which is replaced with the
                    ' field name.
                    Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD").Replace("~#1", strVariableName), False)
                    Exit Select
                End If

                With mobjDataEng
                    ' Type codes 2, 5, 8 and 9, and any code not listed, leave the field unchanged
                    ' without an error. Code 1 takes the Boolean, codes 3, 4, 6, 7, 19, 20 and 21
                    ' take 1 or 0, and code 10 takes text.
                    Select Case .FieldType(strVariableName)
                        Case 2
                            Exit Select
                        Case 5
                            Exit Select
                        Case 8
                            Exit Select
                        Case 9
                            Exit Select
                        Case 1
                            If Not mobjDataEng.SetFieldVal(strVariableName, bolResult) Then
                                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the drive exists result to the database field """ & strVariableName & """.", False)
                                Exit Select
                            End If
                        Case 3, 4, 6, 7, 19, 20, 21
                            ' True is stored as 1 and False as 0 for the numeric type codes.
                            Dim intResult As Integer = 0
                            If bolResult Then
                                intResult = 1
                            Else
                                intResult = 0
                            End If
                            If Not mobjDataEng.SetFieldVal(strVariableName, intResult) Then
                                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the drive exists result in to the database field """ & strVariableName & """.", False)
                                Exit Select
                            End If
                        Case 10
                            Dim strResult1 As String = String.Empty
                            If bolResult Then
                                strResult1 = "TRUE"
                            Else
                                strResult1 = "FALSE"
                            End If
                            ' The text is cut to the field's size. For example, a field of size 3
                            ' receives "TRU" or "FAL", and a size of 5 or more keeps "TRUE" or
                            ' "FALSE" whole.
                            Dim lngSizeOfString As Integer = .FieldSize(strVariableName)
                            If strResult1.Length > lngSizeOfString Then strResult1 = Microsoft.VisualBasic.Left(strResult1, lngSizeOfString)
                            If Not mobjDataEng.SetFieldVal(strVariableName, strResult1) Then
                                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Failed to copy the drive exists result in to the database field """ & strVariableName & """.", False)
                                Exit Select
                            End If
                        Case Else
                            Exit Select
                    End Select
                End With
            Case Else
                ' Any token type other than variable or field, including the initial -1, is
                ' reported as an invalid destination.
                Call mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "The destination for the drive exists is invalid.", False)
                Exit Select
        End Select
TidyUpAndExit:
        On Error Resume Next
        ' On Error Resume Next covers this exit logging, and the Nothing check avoids a call on a
        ' missing diagnostics object.
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        Exit Function
errorhandler:
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        ' Execution resumes after the failing statement, so an error in one check lets the
        ' following steps continue.
        Resume Next
    End Function
#End Region

#Region "NOTARGET - ACTION - DuplicateList"
    ''' <summary>
    ''' Copies a project lookup list under a new name. An existing list with that name is replaced
    ''' only when the replace option is on. Names are trimmed, expanded through mobjCore, and
    ''' trimmed again, because the expansion can add surrounding spaces.
    ''' </summary>
    Public Sub Execute_DuplicateList(ByRef objAction As FOXProject.CAction)

        Dim strSourceListName As String = String.Empty
        Dim strOutputListName As String = String.Empty
        Dim objSourceLookupList As FOXCore.CLookupList = Nothing
        Dim objOutputLookupList As FOXCore.CLookupList = Nothing
        Dim bolReplace As Boolean = False

        On Error GoTo ErrorHandler

        With objAction
            ' Returns without doing anything for any other action type. The jump goes to the label
            ' before any list is touched.
            If .ActionType <> FOXEnum.GenmActionType.mintActionType_DuplicateList Then GoTo TidyUpAndExit
            With .ExtProp
                If .PropertyExists("DUPLICATELIST_LIST") Then strSourceListName = CType(.Value("DUPLICATELIST_LIST"), String).Trim()
                If .PropertyExists("DUPLICATELIST_SAVEAS") Then strOutputListName = CType(.Value("DUPLICATELIST_SAVEAS"), String).Trim()
                If .PropertyExists("DUPLICATELIST_REPLACE") Then bolReplace = CType(.Value("DUPLICATELIST_REPLACE"), Boolean)
            End With
        End With

        strSourceListName = mobjCore.TranslateEntireString(strSourceListName).Trim()
        strOutputListName = mobjCore.TranslateEntireString(strOutputListName).Trim()

        ' The source must exist before anything else is checked, so a missing source is reported
        ' even when the names are also equal.
        If mobjProject.LookupLists.LookupListExists(strSourceListName) Then
            objSourceLookupList = mobjProject.LookupLists.LookupList(strSourceListName)
        Else
            mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_ExecutionError, System.Reflection.MethodBase.GetCurrentMethod, "The specified source list does not exist.", False)
            GoTo TidyUpAndExit
        End If

        ' Copying a list onto itself is refused. With replace on, it would otherwise delete the
        ' source before copying it.
        If strSourceListName = strOutputListName Then
            mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_ExecutionError, System.Reflection.MethodBase.GetCurrentMethod, "The source list and the output list is the same.", False)
            GoTo TidyUpAndExit 'no point in trying to do somehting that is not possible
        End If

        If mobjProject.LookupLists.LookupListExists(strOutputListName) Then
            If Not bolReplace Then
                mobjRunSettings.Error_Action.SetError(GenmActionErrorType.mintErrorWarning_GeneralError, System.Reflection.MethodBase.GetCurrentMethod, "Unable to create the list because a list named """ & strOutputListName & """ already exists.", False)
                GoTo TidyUpAndExit 'the settings don't allow to make it, therefore we need to get out of here
            Else
                'so we have to replace the other list, therefore there is no choice but to delete the other list
                mobjProject.LookupLists.DeleteLookupList(strOutputListName)
            End If
        End If

        ' The source is looked up again after any deletion, just before copying.
        objSourceLookupList = mobjProject.LookupLists.LookupList(strSourceListName)
        objOutputLookupList = New FOXCore.CLookupList
        objOutputLookupList.CopyFromLookupList(objSourceLookupList)
        ' The name is assigned after the copy, so the new list carries the output name whatever
        ' the copy set.
        objOutputLookupList.Name = strOutputListName
        'now we add this list to the collection
        With mobjProject.LookupLists
            .AddLookupListByObject(objOutputLookupList)
        End With

TidyUpAndExit:
        ' Only the local references are cleared; the new list stays owned by the project's
        ' LookupLists collection.
        On Error Resume Next
        'so we are done here
        objSourceLookupList = Nothing
        objOutputLookupList = Nothing
        Exit Sub
ErrorHandler:
        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        ' Resume Next continues after the failing statement. The steps that follow, such as adding
        ' the list, still run after an error.
        Resume Next
    End Sub
#End Region

End Class
