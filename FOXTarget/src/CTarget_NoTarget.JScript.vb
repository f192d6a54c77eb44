Imports System.IO
Imports System.Reflection

Imports FOXConstants.CConstants
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEncrypt
Imports FOXEncryption
Imports FOXEnum
Imports FOXProject
Imports FOXTimer.CHighPerformanceTimer
Imports FOXTokens
Imports FOXWin32.CWin32Helper

Partial Public Class CTarget_NoTarget : Implements IDisposable

    ''' <summary>
    ''' Compared against each trimmed, upper-cased line, so the prefix matches whatever case the
    ''' user typed.
    ''' </summary>
    Private Const strFUNCTION_SETVAR As String = "RPAENGINE.SETVAR("

#Region "Scripting"

#Region "JScript.NET"

    ''' <summary>
    ''' Runs user JScript code. Each RPAENGINE.SETVAR(name, value) line is first rewritten into a
    ''' Console.WriteLine call that prints a SETVAR text. In file mode the file contents replace the
    ''' inline code. A numeric timeout in seconds is required. Failures are recorded through
    ''' Error_Action, and the result text goes to the chosen variable when saving is enabled.
    ''' </summary>
    Public Function Execute_JScriptNET(ByRef objAction As CAction) As Boolean

        ' This procedure executes the action: Run JScript.NET

        ' Local variables
        Dim intThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim enmMethod As FOXEnum.genmJScriptNETMethod = 0
        Dim strScriptFile As String = String.Empty
        Dim strTimeout As String = String.Empty
        Dim intTimeout As Integer = 0
        Dim strVBScriptFile As String = String.Empty
        Dim strCode As String = String.Empty
        Dim blnSaveResult As Boolean = False
        Dim strSaveResultTo As String = String.Empty
        Dim strResult As String = String.Empty
        Dim arrLines() As String = Nothing
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadId)
        End If

        ' Update the execution status
        mobjRunSettings.UpdateExecutionStatus("Running JScript.NET Code...")

        ' Populate the variables from the properties
        With objAction.ExtProp
            If .PropertyExists("JSCRIPTNETMETHOD") Then
                enmMethod = .Value("JSCRIPTNETMETHOD")
            End If
            If .PropertyExists("JSCRIPTNETTIMEOUT") Then
                strTimeout = .Value("JSCRIPTNETTIMEOUT")
                strTimeout = mobjEngine_Tokens.TranslateEntireString(strTimeout, False, False)
            End If
            If .PropertyExists("JSCRIPTNETFILE") Then
                ' The path is read in every mode but only used for jscriptnetScriptFromFile, where
                ' the file contents replace any inline code.
                strVBScriptFile = .Value("JSCRIPTNETFILE")
                strVBScriptFile = mobjEngine_Tokens.TranslateEntireString(strVBScriptFile, False, False)
            End If
            If .PropertyExists("JSCRIPTNETCODE") Then
                strCode = .Value("JSCRIPTNETCODE")
                strCode = mobjEngine_Tokens.TranslateEntireString(strCode, False, False)
            End If
            If .PropertyExists("JSCRIPTNETSAVERESULT") Then
                blnSaveResult = .Value("JSCRIPTNETSAVERESULT")
            End If
            If .PropertyExists("JSCRIPTNETSAVERESULTTO") Then
                strSaveResultTo = .Value("JSCRIPTNETSAVERESULTTO")
                strSaveResultTo = mobjEngine_Tokens.TranslateEntireString(strSaveResultTo, False, False)
            End If
        End With

        ' Validate the action
        If enmMethod = genmJScriptNETMethod.jscriptnetScriptFromFile Then

            ' Validate the script file
            If Not FileIO.FileSystem.FileExists(strVBScriptFile) Then

                ' Trace
                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The script file does not exist: " & strVBScriptFile, 0, genmTraceLineColor.Red, -1)

                ' Error
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The script file does not exist: " & strVBScriptFile, False)

                ' Exit the procedure
                GoTo CleanUp

            Else

                ' Read the code into code
                strCode = System.IO.File.ReadAllText(strVBScriptFile)
                ' Tokens in the file are expanded just as they are for inline code.
                strCode = mobjEngine_Tokens.TranslateEntireString(strCode, False, False)

            End If

        End If

        ' Validate the code
        If strCode = String.Empty Then

            ' Trace
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The code field is empty", 0, genmTraceLineColor.Red, -1)

            ' Error
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The code field is empty.", False)

            ' Exit the procedure
            GoTo CleanUp

        End If

        ' Validating save result to variable
        If blnSaveResult Then

            ' Check that the variable exists
            If Not mobjVariables.VariableExists(strSaveResultTo) Then

                ' Trace
                If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The selected variable """ & strSaveResultTo & """ does not exist", 0, genmTraceLineColor.Red, -1)

                ' Error
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_VarNotFound, MethodBase.GetCurrentMethod(), strSaveResultTo, False)

                ' Exit the procedure
                GoTo CleanUp

            End If

        End If

        ' Check the valid of timeout number
        If Not IsNumeric(strTimeout) Then

            ' Trace
            If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The selected timeout value """ & strTimeout & """ is not numeric", 0, genmTraceLineColor.Red, -1)

            ' Error
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The selected timeout value """ & strTimeout & """ is not numeric.", False)

            ' A missing timeout property leaves an empty string, which fails IsNumeric, so every
            ' action needs a timeout.
            GoTo CleanUp

        Else
            ' convert timeout from sec to millisec 
            intTimeout = CInt(strTimeout)
            ' Example: "30" gives 30000 ms. CInt rounds fractions to the nearest even number
            ' ("2.5" gives 2). Values above 2147483 seconds overflow here and go to the error
            ' handler.
            intTimeout = intTimeout * 1000
        End If


        ' Split the entire script into lines array
        arrLines = strCode.Split(vbLf)

        ' Iterate into the code lines
        For Each strLine As String In arrLines

            ' Check to see if this line is SETVARIAVLE keyword code
            If strLine.ToUpper().Trim().StartsWith(strFUNCTION_SETVAR) Then

                ' Get the content within the function
                Dim intStartBracketIndex As Integer = 0
                ' Lines come from splitting on vbLf, so CRLF lines still end in vbCr. The prefix
                ' test trims that away and ignores case and indentation. Before the rewrite, tabs
                ' are removed and the line is trimmed so its text can be found inside strCode.
                ' Replace changes every identical line at once, and later repeats find nothing
                ' left to change.
                Dim strVariableName As String = String.Empty
                Dim strVariableValue As String = String.Empty
                Dim strNewFunction As String = String.Empty

                ' Get variable name
                intStartBracketIndex = strLine.IndexOf("(")
                ' The name is the text between the first "(" and the next comma. On a line with no
                ' comma the length is negative, Substring throws, and the error handler takes
                ' over.
                strVariableName = strLine.Substring(intStartBracketIndex + 1, strLine.IndexOf(",", intStartBracketIndex + 1) - intStartBracketIndex - 1).Trim()

                ' Get variable value
                intStartBracketIndex = strLine.IndexOf(",")
                ' The value ends at the first ")" after the first comma, so the value itself must
                ' not contain ")".
                strVariableValue = strLine.Substring(intStartBracketIndex + 1, strLine.IndexOf(")", intStartBracketIndex + 1) - intStartBracketIndex - 1).Trim()

                ' Example: RPAENGINE.SETVAR(total, a + 1) becomes
                ' System.Console.WriteLine("RPAENGINE.SETVAR("+total+", "+ String(a + 1) +")");
                ' The name is inserted without quotes, so JScript evaluates it as an expression,
                ' just like the value.
                strNewFunction = String.Format("System.Console.WriteLine({0}{1}{2}{3}{4}{5}{6}{7}{8}{9}{10}{11}{12}){13});", """"c, strFUNCTION_SETVAR, """"c, "+", strVariableName, "+", """"c, ", ", """"c, "+ String(", strVariableValue, ") +", """"c, """"c)

                ' Remove tabs and white spaces
                strLine = strLine.Replace(vbTab, "").Trim()

                ' Replace the new corrected script line
                strCode = strCode.Replace(strLine, strNewFunction)

                ' Let all variables empty
                intStartBracketIndex = 0
                strVariableName = Nothing
                strVariableValue = Nothing
                strNewFunction = Nothing

            End If

        Next

        ' Execute the code
        strResult = Me.CompileExecuteCode(strCode, intTimeout, "JScript")
        ' A compile error or a timeout is recorded through Error_Action and returns False.
        Execute_JScriptNET = Not mobjRunSettings.Error_Action.ErrorOccurred

CleanUp:
        ' Errors in cleanup are ignored so the status reset and the exit trace still happen.
        On Error Resume Next

        ' Assign result to variable if enabled
        If blnSaveResult Then
            ' Runs on every exit path. After a validation failure the variable is overwritten with
            ' an empty string, and after a runtime error it receives the "Error n: description"
            ' text. If the variable does not exist, Resume Next ignores the failure.
            mobjVariables.SetVariableValue(strSaveResultTo, strResult, True)
        End If

        ' Set all local arrays to nothing to avoid leaks
        arrLines = Nothing

        ' Set the status back to ready
        mobjRunSettings.UpdateExecutionStatus("")

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, intThreadId)

        Exit Function

ErrorHandler:
        ' Error
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        ' This text, not an empty value, is what the result variable gets when the code, the file
        ' read or the SETVAR rewrite throws.
        strResult = "Error " & Err.Number & ": " & Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, MethodBase.GetCurrentMethod())

        GoTo CleanUp

    End Function

#End Region


#End Region

#Region "Lists"

    ''' <summary>
    ''' Writes "True" or "False" as text into the named variable. When the variable is missing, an
    ''' error is recorded and nothing is written.
    ''' </summary>
    Public Sub Execute_ListExists(ByRef objAction As FOXProject.CAction)

        ' This procedure executes the action: List Exists

        Dim strList As String = String.Empty
        Dim strSaveTo As String = String.Empty
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        With objAction

            ' Quit if wrong action sent
            If .ActionType <> genmClickActionType.ListExists Then Exit Sub

            With .ExtProp

                ' Populate from the ext prop list
                If .PropertyExists("LISTEXISTS_LIST") Then strList = CStr(.Value("LISTEXISTS_LIST")).Trim()
                If .PropertyExists("LISTEXISTS_SAVETO") Then strSaveTo = .Value("LISTEXISTS_SAVETO")

            End With

            ' Translate the list
            strList = Me.mobjEngine_Tokens.TranslateEntireString(strList, False, False)

            ' Translate the saveto
            strSaveTo = mobjCore.TranslateEntireString(strSaveTo).Trim()

            ' Validate
            If Not mobjVariables.VariableExists(strSaveTo) Then

                ' The variable is missing
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_VarNotFound, MethodBase.GetCurrentMethod(), strSaveTo, False)

            ElseIf Not mobjProject.LookupLists.LookupListExists(strList) Then

                ' List does not exists

                ' Set the variable value
                mobjProject.Variables.SetVariableValue(strSaveTo, "False", True)

            Else

                ' List does exists

                ' Set the variable value
                mobjProject.Variables.SetVariableValue(strSaveTo, "True", True)

            End If

        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        ' Continues at the statement after the one that failed, so the sub can go on to later
        ' steps after an error is traced.
        Resume Next

    End Sub

    ''' <summary>
    ''' The list is checked before the variable, so a missing list reports BadValue even when the
    ''' variable is also missing. An empty column name is an error, not a "False" result.
    ''' </summary>
    Public Sub Execute_ListColumnExists(ByRef objAction As FOXProject.CAction)

        Dim strList As String = String.Empty
        Dim strColumn As String = String.Empty
        Dim strSaveTo As String = String.Empty

        Dim objList As FOXCore.CLookupList
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        With objAction

            ' Quit if wrong action sent
            If .ActionType <> genmClickActionType.ListColumnExists Then Exit Sub

            With .ExtProp

                ' Populate from the ext prop list
                If .PropertyExists("LISTCOLUMNEXISTS_LIST") Then strList = .Value("LISTCOLUMNEXISTS_LIST") : strList = mobjEngine_Tokens.TranslateEntireString(strList, False, False).Trim()
                If .PropertyExists("LISTCOLUMNEXISTS_COLUMN") Then strColumn = .Value("LISTCOLUMNEXISTS_COLUMN") : strColumn = mobjEngine_Tokens.TranslateEntireString(strColumn, False, False).Trim()
                If .PropertyExists("LISTCOLUMNEXISTS_SAVETO") Then strSaveTo = .Value("LISTCOLUMNEXISTS_SAVETO") : strSaveTo = mobjEngine_Tokens.TranslateEntireString(strSaveTo, False, False)

            End With

            ' Validate list
            If Not mobjProject.LookupLists.LookupListExists(strList) Then

                ' Error
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The list does not exist.", False)

            Else

                ' Define a list object
                objList = mobjProject.LookupLists.LookupList(strList)

                ' Validate
                If Not mobjVariables.VariableExists(strSaveTo) Then

                    ' The variable is missing
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_VarNotFound, MethodBase.GetCurrentMethod(), strSaveTo, False)

                ElseIf strColumn = "" Then

                    ' Trace
                    If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), 0, "The column field is empty", 0, genmTraceLineColor.Red, -1)

                    ' The column field is emtpy
                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The column field is empty.", False)

                Else

                    With objList

                        ' Validate column
                        If Not .Columns.LookupListColExists(strColumn) Then

                            ' Column does not exists

                            ' Set the variable value
                            mobjProject.Variables.SetVariableValue(strSaveTo, "False", True)

                        Else

                            ' Column does exists

                            ' Set the variable value
                            mobjProject.Variables.SetVariableValue(strSaveTo, "True", True)

                        End If

                    End With

                End If

            End If

        End With

        On Error Resume Next

        ' Dereference
        objList = Nothing

        Exit Sub

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        ' Continues after the failing statement, so any remaining steps still run once the error
        ' has been traced.
        Resume Next

    End Sub

#End Region

#Region "Windows System"

#Region "Lock"

    ''' <summary>
    ''' Returns True when the workstation ends up locked, including when it was already locked. A
    ''' failed lock call, a missing action or a runtime error returns False and records an error.
    ''' </summary>
    Public Function Execute_Lock(ByRef objAction As CAction) As Boolean

        ' This procedure executes the action: Lock

        On Error GoTo ErrorHandler

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)

        Execute_Lock = False
        Dim blnSuccess As Boolean
        Dim enmLockType As genmLockType
        Dim strErrorMessage As String = ""
        Dim tmr As FOXTimer.CHighPerformanceTimer
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        ' Check we have what we need
        If Not (objAction Is Nothing) Then

            With objAction
                ' Read without PropertyExists, so the lock type must be present. A failure here
                ' goes through the error handler and is reported as unable to lock.
                enmLockType = .ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genm.LOCK_LOCKTYPE))
            End With

            ' Check to see if the workstation is actually unlocked
            If mobjWin32Helper.IsWorkstationUnlocked() = False Then

                ' It is already locked

                ' Check the option
                If enmLockType = genmLockType.RestartEngine Then

                    ' Restart the runner
                    With mobjRunSettings

                        ' Only restart if the script is running
                        If .RunState = genmRunState.Running Then

                            ' Set the run state
                            .RunState = genmRunState.RestartingEngine

                            ' Abort the script right now
                            mobjAbort.AbortScript(genmAbortCondition.RestartEngine, False)

                        End If

                    End With

                End If

                ' Success
                Execute_Lock = True

            Else

                ' Lock it
                blnSuccess = mobjWin32Helper.Win32APIHelper.LockWorkStationHelper()

                ' Check the failed flag
                If blnSuccess = False Then GoTo CleanUp

                ' Check the option
                Select Case enmLockType

                    ' The restart only happens while the script is Running. In any other run state
                    ' this lock type does nothing more, here and in the already-locked branch.
                    Case genmLockType.RestartEngine

                        ' Restart the runner
                        With mobjRunSettings

                            ' Only restart if the script is running
                            If .RunState = genmRunState.Running Then

                                ' Set the run state
                                .RunState = genmRunState.RestartingEngine

                                ' Abort the script right now
                                mobjAbort.AbortScript(genmAbortCondition.RestartEngine, False)

                            End If

                        End With

                    ' Only Wait pauses. Other lock types continue as soon as the lock call
                    ' succeeds.
                    Case genmLockType.Wait

                        ' Wait for 5 sec for the lock to engage
                        tmr = New FOXTimer.CHighPerformanceTimer
                        tmr.Pause(5000, 0)

                End Select

                ' Success
                Execute_Lock = True
                ' Leaving here skips CleanUp, so the exit trace is written only on the
                ' already-locked and failure paths.
                Exit Function

            End If

        End If

' Reached when the lock call fails, when objAction is Nothing, or from the error handler.
' strErrorMessage is never set elsewhere, so the default message is always used.
CleanUp:
        On Error Resume Next

        ' Dereference
        tmr = Nothing

        ' Check the return value
        If Execute_Lock = False Then

            ' Check the error message
            If Len(strErrorMessage) = 0 Then strErrorMessage = "Unable to lock the workstation."

            ' Error
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), strErrorMessage, False)

        End If

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)

        Exit Function

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        GoTo CleanUp

    End Function

#End Region

#Region "MapDrive"

    Public Function Execute_MapDrive(ByRef objAction As CAction) As Boolean

        ' This procedure executes the action: Map Drive

        Dim strDriveLetter As String = String.Empty
        Dim strFolderPath As String = String.Empty
        Dim blnUseCredentials As Boolean = False
        Dim strUsername As String = String.Empty
        Dim strCredentialName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim objCredential As FOXCore.CCredential = Nothing
        Dim blnCredentialFound As Boolean = False
        Dim strError As String = String.Empty
        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)

        ' Check we have what we need
        If (objAction Is Nothing) OrElse (mobjWin32Helper Is Nothing) OrElse (mobjCore Is Nothing) Then GoTo CleanUp

        ' Set the success flag
        Execute_MapDrive = False

        ' Populate variables from the action properties
        With objAction.ExtProp
            If .PropertyExists("MAPDRIVELETTER") Then strDriveLetter = .Value("MAPDRIVELETTER")
            If .PropertyExists("MAPDRIVEFOLDER") Then strFolderPath = .Value("MAPDRIVEFOLDER")
            If .PropertyExists("MAPDRIVEUSECREDS") Then blnUseCredentials = .Value("MAPDRIVEUSECREDS")
            If blnUseCredentials Then
                ' MAPDRIVEPASSWORD holds the name of a stored credential, matched below against
                ' CCredential.Name. Unlike the letter and folder, it is not translated.
                If .PropertyExists("MAPDRIVEPASSWORD") Then strCredentialName = .Value("MAPDRIVEPASSWORD")
            Else
                strCredentialName = ""
            End If
        End With

        ' Translate incoming text
        With mobjCore
            strDriveLetter = .TranslateEntireString(strDriveLetter)
            strFolderPath = .TranslateEntireString(strFolderPath)
        End With

        ' Credentials
        If blnUseCredentials Then

            ' Try and find the credential name in the collection
            If (mobjProject.Credentials IsNot Nothing) AndAlso (mobjProject.Credentials.Count > 0) Then

                ' Loop through the collection
                For intIndex As Integer = 1 To mobjProject.Credentials.Count
                    ' The collection is indexed from 1, and the first credential whose name
                    ' matches is used.
                    objCredential = mobjProject.Credentials.Item(intIndex)
                    If (objCredential IsNot Nothing) Then
                        If objCredential.Name = strCredentialName Then blnCredentialFound = True : Exit For
                    End If
                Next

                ' Check if found
                If blnCredentialFound Then

                    ' Populate the username and password variables
                    strUsername = objCredential.Username
                    ' Only the matched credential's password is decrypted, and it is passed
                    ' straight to MapDrive.
                    strPassword = mobjCore.Encryption.Decrypt(objCredential.Password)

                Else
                    ' An unmatched name still maps with credentials turned on, using an empty
                    ' username and password.
                    strUsername = "" : strPassword = ""
                End If

            Else
                strUsername = "" : strPassword = ""
            End If

        End If

        ' Remove any trailing backslashes from the folder that is being mapped
        If Right(strFolderPath, 1) = "\" Then strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)

        ' Map the drive
        With mobjWin32Helper
            ' The step above removes only one trailing backslash, e.g. "\\server\share\" becomes
            ' "\\server\share".
            If .MapDrive(strDriveLetter, strFolderPath, blnUseCredentials, strError, strUsername, strPassword) = False Then

                ' Report the error
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), strError, False)

            Else
                Execute_MapDrive = True
            End If
        End With

CleanUp:
        On Error Resume Next

        'Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)

        Exit Function

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        ' Continues after the failing statement. For example, if decryption throws, strPassword
        ' stays empty and the mapping is still attempted.
        Resume Next

    End Function

#End Region

#End Region

#Region "Local variable methods"

    ''' <summary>
    ''' Builds a new list from list 1's rows followed by list 2's rows. Both lists must exist, must
    ''' have different names, and must share column names in the same order. An existing target list
    ''' is replaced only when MERGELISTS_REPLACE is set. Any other action type returns silently.
    ''' </summary>
    Public Sub Execute_MergeLists(ByRef objAction As FOXProject.CAction)

        ' This procedure executes the Merge Lists action

        Dim strList1 As String = String.Empty
        Dim strList2 As String = String.Empty
        Dim strSaveToList As String = String.Empty
        Dim blnReplace As Boolean = False

        ' To track any additional rows for list 2
        Dim blnAddTrackValues As Boolean = False

        ' To populate the new values
        Dim intNewRowIndex As Integer = 0

        ' To track the number of rows in list 1
        Dim intList1RowCount As Integer = 0

        ' Define all the local list objects
        Dim objList1 As FOXCore.CLookupList = Nothing
        Dim objList2 As FOXCore.CLookupList = Nothing
        Dim objListToSave As FOXCore.CLookupList = Nothing
        Dim objList As FOXCore.CLookupList = Nothing

        ' Dictionary object to return a new dictionary
        Dim lstRows As List(Of Integer) = New List(Of Integer)
        Dim dicSourceRows As Dictionary(Of Tuple(Of Integer, Integer), String) = New Dictionary(Of Tuple(Of Integer, Integer), String)
        Dim dicNewRows As Dictionary(Of Tuple(Of Integer, Integer), String) = New Dictionary(Of Tuple(Of Integer, Integer), String)

        Dim intErrNumber As Integer
        Dim strErrDescription As String

        On Error GoTo ErrorHandler

        With objAction

            ' Quit if wrong action sent
            If .ActionType <> FOXEnum.genmClickActionType.ListMergeLists Then Exit Sub

            With .ExtProp

                ' Populate from the ext prop list
                If .PropertyExists("MERGELISTS_LIST1") Then strList1 = .Value("MERGELISTS_LIST1") : strList1 = mobjCore.TranslateEntireString(strList1).Trim()
                If .PropertyExists("MERGELISTS_LIST2") Then strList2 = .Value("MERGELISTS_LIST2") : strList2 = mobjCore.TranslateEntireString(strList2).Trim()
                If .PropertyExists("MERGELISTS_SAVETOLIST") Then strSaveToList = .Value("MERGELISTS_SAVETOLIST") : strSaveToList = mobjCore.TranslateEntireString(strSaveToList).Trim()
                If .PropertyExists("MERGELISTS_REPLACE") Then blnReplace = .Value("MERGELISTS_REPLACE")

            End With

            ' Validate
            If mobjProject.LookupLists.LookupListExists(strList1) Then

                objList1 = mobjProject.LookupLists.LookupList(strList1)

            Else

                ' List does not exists
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_Invalid, MethodBase.GetCurrentMethod(), "The specified list 1 """ & strList1 & """ does not exist.", False)
                Exit Sub
            End If

            If mobjProject.LookupLists.LookupListExists(strList2) Then

                objList2 = mobjProject.LookupLists.LookupList(strList2)

            Else

                ' List does not exists
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_Invalid, MethodBase.GetCurrentMethod(), "The specified list 2 """ & strList2 & """ does not exist.", False)
                Exit Sub

            End If

            ' -----------------------------------------------------------------------
            ' List names issue
            ' List does not exists and replace - True
            ' -----------------------------------------------------------------------

            If strList1 = strList2 Then

                ' List 1 and List 2 must have different values
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_Invalid, MethodBase.GetCurrentMethod(), "The list 1 name and the list 2 name is the same.", False)
                Exit Sub
            End If

            ' Validate
            If mobjProject.LookupLists.LookupListExists(strSaveToList) Then

                If blnReplace = False Then

                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "Unable to create the new list because a list named """ & strSaveToList & """ already exists.", False)
                    Exit Sub

                Else

                    ' The existing target must be deleted before the merged list can be added
                    ' under its name.
                    blnAddTrackValues = True

                End If

            End If

            ' -----------------------------------------------------------------------
            ' List columns/column name issue
            ' Different columns number
            ' Different columns name to their index
            ' -----------------------------------------------------------------------

            ' Compare the Columns number for the lists
            If objList1.Columns.Count <> objList2.Columns.Count Then

                mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The lists have a different number of columns.", False)
                Exit Sub

            End If

            ' Compare the columns name to their indices
            Dim intColIndex As Integer = 0
            For intColIndex = 1 To objList1.Columns.Count

                ' Columns are compared by position from 1, so identical names in a different order
                ' are rejected.
                If objList1.Columns(intColIndex).ColumnName <> objList2.Columns(intColIndex).ColumnName Then

                    mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), "The names of column number " & intColIndex & " do not match.", False)
                    Exit Sub

                End If

            Next

            ' We have the same columns list number and columns names

            ' Reset column index to be zero
            intColIndex = 0

            ' Get list1 source rows
            dicSourceRows = objList1.RowsRecordset

            ' Iterate for list1 source rows
            For Each row In dicSourceRows
                ' One entry per cell rather than per row keeps lstRows aligned with the
                ' cell-by-cell loops below.
                lstRows.Add(row.Key.Item1)
            Next

            ' Merge the first list rows into dicNewRows
            For Each row In dicSourceRows
                ' lstRows holds one row number per cell, in the same enumeration order as this
                ' loop, so list 1 cells keep their own row and column keys.
                Dim item As Tuple(Of Integer, Integer) = New Tuple(Of Integer, Integer)(lstRows(intNewRowIndex), row.Key.Item2)
                dicNewRows.Add(item, row.Value)
                intNewRowIndex += 1
            Next

            ' Get the second list rows number
            dicSourceRows = objList2.RowsRecordset

            ' Store the first list rows number into a variable
            intList1RowCount = objList1.RowCount

            ' Iterate for list2 source rows
            For Each row In dicSourceRows
                lstRows.Add(row.Key.Item1)
            Next

            ' Merge the second list rows into dicNewRows
            For Each row In dicSourceRows

                ' This loop continues intNewRowIndex from the list 1 cell count, so
                ' lstRows(intNewRowIndex) is this cell's own row in list 2. Adding list 1's
                ' RowCount places it below list 1. Example: with 3 rows in list 1, the list 2 cell
                ' (2, 4) becomes (5, 4).
                Dim item As Tuple(Of Integer, Integer) = New Tuple(Of Integer, Integer)(lstRows(intNewRowIndex) + intList1RowCount, row.Key.Item2)
                dicNewRows.Add(item, row.Value)
                intNewRowIndex += 1

            Next

            ' Define a new list
            objListToSave = New FOXCore.CLookupList
            ' Reused as the running row counter written into column 1.
            intNewRowIndex = 0

            ' Save the values to the new list
            With objListToSave

                ' Save the new list name
                .Name = strSaveToList

                ' Copy from the view
                .Columns.CopyFromLookupListCols(objList1.Columns)

                ' Save values into the new list
                For Each row In dicNewRows
                    ' Column 1 is not copied from the sources. It receives a running number that
                    ' rises with each column-1 cell. With 3 + 2 rows the merged column 1 reads 1
                    ' to 5. It lines up with the other columns only while source rows run 1..n
                    ' without gaps and enumerate in row order.
                    If row.Key.Item2 = 1 Then
                        intNewRowIndex += 1
                        .StoreValue(intNewRowIndex, row.Key.Item2, intNewRowIndex, False)
                    Else
                        .StoreValue(row.Key.Item1, row.Key.Item2, row.Value, False)
                    End If
                Next

            End With

            ' -----------------------------------------------------------------------
            ' Replace
            ' -----------------------------------------------------------------------

            With mobjProject

                If blnAddTrackValues Then

                    ' Check if the the list1 or list2 has the same name as the "saveto" name
                    ' So we need to track the list and add its properties to the new list
                    If strList1 = strSaveToList OrElse strList2 = strSaveToList Then

                        ' Fetched before the delete below, so when a source list is being replaced
                        ' its Description, GUID and ListType carry over to the new list.
                        objList = .LookupLists.LookupList(strSaveToList)

                        objListToSave.Description = objList.Description
                        objListToSave.GUID = objList.GUID
                        objListToSave.ListType = objList.ListType

                    End If

                    ' Delete the old list which will be replaced
                    .LookupLists.DeleteLookupList(strSaveToList, True)

                End If

                ' Added only after the delete above, so the new list can take the freed name.
                .LookupLists.AddLookupListByObject(objListToSave, True)

            End With

        End With

        On Error Resume Next

        ' Dereference
        objList1 = Nothing
        objList2 = Nothing
        objListToSave = Nothing
        objList = Nothing
        lstRows = Nothing
        dicNewRows = Nothing
        dicSourceRows = Nothing

        Exit Sub

ErrorHandler:
        intErrNumber = Err.Number
        strErrDescription = Err.Description

        ' Trace
        If Not (mobjDiag Is Nothing) AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)

        ' Records the error and stops, so no partly merged list is saved.
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.ActionError_BadValue, MethodBase.GetCurrentMethod(), strErrDescription, False)
        Exit Sub

    End Sub

#End Region

End Class
