' Carries out actions that need no target window: setting the system volume, testing whether a
' variable exists, compiling and running VB.NET code, running VBScript, speaking text, and waiting
' for the clipboard to receive data. Each method reads its settings from the action's ExtProp bag,
' expands tokens in the text values, validates them, and then hands the work to a helper object
' such as mobjSound, mobjVariables, CompileExecuteCode, mobjScriptEngine, CSpeech or the Windows
' Forms Clipboard. Problems are reported through mobjRunSettings.Error_Action rather than thrown
' to the caller. Most methods trap runtime errors with On Error GoTo ErrorHandler and leave
' through a CleanUp or SafeExit label that restores state, clears the status text and writes the
' trace exit.
#Region "Imports"

Imports FOXCore.modAppGlobals
Imports FOXDiag.modDiag
Imports System.Windows.Forms

Imports FOXCore
Imports FOXEnum
Imports FOXEnum.genmDict
Imports FOXEnum.genmErrReport
Imports FOXEnum.genmSession

#End Region

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region "Constants"
#End Region

#Region "Class Level Variables"

#End Region

#Region "Execute_ Methods"

  ''' <summary>
  ''' Returns True only when mobjSound.Execute_Volume reports success; every validation failure
  ''' records an error on Error_Action and leaves the result at its default of False.
  ''' </summary>
  Public Function Execute_Volume(ByRef objAction As FOXProject.CAction) As Boolean

    Dim objCursor As Cursor = Nothing
    Dim enuVolumeType As genmVolumeLevel = genmVolumeLevel.vlNone
    Dim strNewVolume As String = String.Empty
    Dim intNewVolume As Integer = 0
    Dim intActualNewVolume As Integer = 0
    Dim blnUnmute As Boolean = False
    Dim strErrMessage As String = String.Empty

    On Error GoTo ErrorHandler

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
    End If

    ' These two exits run before the cursor is saved, so objCursor stays Nothing and CleanUp does
    ' not touch the cursor; no error is recorded on Error_Action for them.
    If objAction Is Nothing Then GoTo CleanUp
    If mobjSound Is Nothing Then GoTo CleanUp

    ' CleanUp puts back this saved cursor on every later exit.
    objCursor = Cursor.Current
    Cursor.Current = Cursors.WaitCursor

    With objAction.ExtProp

      ' The stored type is converted with CInt and then implicitly to genmVolumeLevel. The exact
      ' level is read for every type, but only the last three cases below use it.
      enuVolumeType = CInt(.Value("VOLUMEVOLUMETYPE"))
      strNewVolume = .Value("VOLUMEEXACTLEVEL")
      blnUnmute = CBool(.Value("VOLUMEUNMUTE"))

    End With

    strNewVolume = mobjCore.TranslateEntireString(strNewVolume)

    ' Preset types map to fixed percentages: lowest 0, low 25, medium 50, high 75 and highest 100.
    Select Case enuVolumeType

      Case genmVolumeLevel.vlLowest
        intActualNewVolume = 0

      Case genmVolumeLevel.vlLow
        intActualNewVolume = 25

      Case genmVolumeLevel.vlMedium
        intActualNewVolume = 50

      Case genmVolumeLevel.vlHigh
        intActualNewVolume = 75

      Case genmVolumeLevel.vlHighest
        intActualNewVolume = 100

      ' Exact, increase and decrease all take the typed number, which must lie in 0 to 100
      ' inclusive; "30" gives 30 and "150" is rejected. The volume type is passed to mobjSound
      ' together with the number, so how the number is applied for increase or decrease is decided
      ' there.
      Case genmVolumeLevel.vlExactLevel, genmVolumeLevel.vlIncrease, genmVolumeLevel.vlDecrease

        If IsNumeric(strNewVolume) Then

          ' IsNumeric also accepts decimals, and CInt rounds them, so "12.6" becomes 13.
          intNewVolume = CInt(strNewVolume)

          If intNewVolume > 100 OrElse intNewVolume < 0 Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "Volume Level out of range.", False)
            GoTo CleanUp
          Else
            intActualNewVolume = intNewVolume
          End If
        Else
          mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "New volume [" & strNewVolume & "] is not a number.", False)
          GoTo CleanUp
        End If

      Case Else
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "Invalid Volunm Level.", False)
        GoTo CleanUp
    End Select


    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before call to mobjSound.Execute_Volume(" & intActualNewVolume.ToString & ", False, strErrMessage)")
    End If

    ' On failure the message filled in by the sound object becomes the text of the action error.
    If Not mobjSound.Execute_Volume(enuVolumeType, intActualNewVolume, blnUnmute, False, strErrMessage) Then
      mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, strErrMessage, False)
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After the call to mobjSound.Execute_Volume FAILED with error message [" & strErrMessage & "].")
      End If
    Else
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "After the call to mobjSound.Execute_Volume SUCCEDDED!")
      End If

      Execute_Volume = True
    End If

CleanUp:
    On Error Resume Next

    ' Puts back the cursor that was saved before the wait cursor was shown.
    If Not objCursor Is Nothing Then Cursor.Current = objCursor

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
    End If
    Exit Function

ErrorHandler:
    ' Err is copied into locals before any other call is made in the handler.
    Dim lngErrNum As Integer = Err.Number
    Dim strErrDesc As String = Err.Description


    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    End If

    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

    mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod)

    ' Resume Next continues with the statement after the one that failed, not at CleanUp, so the
    ' rest of the method still runs after an unexpected error.
    Resume Next

  End Function

  ''' <summary>
  ''' Writes "True" or "False" into a target variable, depending on whether another named variable
  ''' exists. Actions of any other type are ignored.
  ''' </summary>
  Public Sub Execute_VariableExists(ByRef objAction As FOXProject.CAction)

    Dim strVariableToCheck As String = String.Empty
    Dim strExistsVariableName As String = String.Empty

    On Error GoTo ErrorHandler

    If objAction.ActionType <> genmActions.atVariableExists Then GoTo CleanUp

    With objAction.ExtProp
      ' A missing property leaves that name as an empty string.
      If .PropertyExists("VARIABLEEXISTS_VARIABLE") Then
        strVariableToCheck = .Value("VARIABLEEXISTS_VARIABLE")
      End If
      If .PropertyExists("VARIABLEEXISTS_SAVETO") Then
        strExistsVariableName = .Value("VARIABLEEXISTS_SAVETO")
      End If
    End With

    ' Both names are token-expanded and trimmed before lookup, so a name can be supplied through a
    ' token.
    strVariableToCheck = mobjCore.TranslateEntireString(strVariableToCheck).Trim
    strExistsVariableName = mobjCore.TranslateEntireString(strExistsVariableName).Trim

    ' The target variable must already exist. It is checked through mobjVariables, while the test
    ' and the write below go through mobjProject.Variables.
    If Not mobjVariables.VariableExists(strExistsVariableName) Then
      mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_VariableDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod, strExistsVariableName)
      GoTo CleanUp
    End If

    'Check if exists 
    'If the variables doesn't exist then write false
    'If the variable exists write true
    If Not mobjProject.Variables.VariableExists(strVariableToCheck) Then
      ' The stored values are the strings "False" and "True", not Boolean values.
      mobjProject.Variables.SetVariableValue(strExistsVariableName, "False")
    Else
      mobjProject.Variables.SetVariableValue(strExistsVariableName, "True")
    End If

CleanUp:
    On Error Resume Next

    Exit Sub

' This handler only traces and prints the error; it records nothing on Error_Action and resumes at
' the next statement.
ErrorHandler:

    Dim lngErrNum As Integer = Err.Number
    Dim strErrDesc As String = Err.Description

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    End If

    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

    Resume Next

  End Sub

  ''' <summary>
  ''' Reads the run method, timeout, file path, code and save options, optionally loads the code
  ''' from a file, rewrites SETVAR lines into console output, and compiles and runs the code with a
  ''' timeout in milliseconds. CleanUp writes the text result to the chosen variable on every exit
  ''' path.
  ''' </summary>
  Public Function Execute_VBNET(ByRef objAction As FOXProject.CAction) As Boolean

    ' The thread id is passed to both trace enter and trace exit so the two entries can be
    ' matched.
    Dim intThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
    Dim vbNETMethod As genmVBNETMethod = genmVBNETMethod.vbnetUndefined
    Dim vbNETTimeout As String = String.Empty
    Dim strVbNetFilePath As String = String.Empty
    Dim intNETTimeout As Integer = 0
    Dim vbNETCode As String = String.Empty
    Dim vbNETVariable As String = String.Empty
    Dim vbNETSaveToVariable As Boolean = False
    Dim vbNETSaveTo As String = String.Empty
    Dim vbNETResult As String = String.Empty
    Dim arrStrings() As String = Nothing

    On Error GoTo ErrorHandler

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, , intThreadId)
    End If

    ' This status text is cleared again in CleanUp.
    mobjRunSettings.UpdateExecutionStatus("Running VB.NET Code...")


    With objAction.ExtProp

      If .PropertyExists("VBNETMETHOD") Then
        ' The stored value is converted implicitly to genmVBNETMethod, and VBNETSAVERESULT below
        ' is converted implicitly to Boolean.
        vbNETMethod = .Value("VBNETMETHOD")
      End If

      If .PropertyExists("VBNETTIMEOUT") Then
        vbNETTimeout = .Value("VBNETTIMEOUT")
        vbNETTimeout = mobjEngine_Tokens.TranslateEntireString(vbNETTimeout)
      End If

      If .PropertyExists("VBNETFILE") Then
        strVbNetFilePath = .Value("VBNETFILE")
        strVbNetFilePath = mobjEngine_Tokens.TranslateEntireString(strVbNetFilePath)
      End If

      If .PropertyExists("VBNETCODE") Then
        vbNETCode = .Value("VBNETCODE")
        vbNETCode = mobjEngine_Tokens.TranslateEntireString(vbNETCode)
      End If

      If .PropertyExists("VBNETSAVERESULT") Then
        vbNETSaveToVariable = .Value("VBNETSAVERESULT")
      End If

      If .PropertyExists("VBNETSAVERESULTTO") Then
        vbNETSaveTo = .Value("VBNETSAVERESULTTO")
        vbNETSaveTo = mobjEngine_Tokens.TranslateEntireString(vbNETSaveTo)
      End If

    End With

    'If the vbNETMethod is "execute from a file" then read the code from the file
    If vbNETMethod = genmVBNETMethod.vbnetExecuteFromFile Then

      'If the file doesn't exist set and error.
      If Not FileIO.FileSystem.FileExists(strVbNetFilePath) Then
        If Not mobjDiag Is Nothing Then
          If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The script file does not exist: " & strVbNetFilePath)
        End If
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "The script file does not exist: " & strVbNetFilePath)
        GoTo CleanUp
      End If

      ' The file contents replace any inline VBNETCODE, and tokens are expanded again on the text
      ' read from the file.
      vbNETCode = IO.File.ReadAllText(strVbNetFilePath)

      'Translate any tokens
      vbNETCode = mobjEngine_Tokens.TranslateEntireString(vbNETCode)

    End If

    ' This check runs after the optional file read, so an empty script file fails here as well.
    If vbNETCode = String.Empty Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The code field is empty")
      End If
      mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "The code field is empty.")
      GoTo CleanUp
    End If


    ' The save variable is checked before anything is compiled, so a missing variable stops the
    ' action without running any code.
    If vbNETSaveToVariable Then

      'Does the selected variable exists?
      If Not mobjVariables.VariableExists(vbNETSaveTo) Then
        If Not mobjDiag Is Nothing Then
          If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The selected variable """ & vbNETSaveTo & """ does not exist")
        End If
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_VariableDoesNotExist, System.Reflection.MethodBase.GetCurrentMethod, vbNETSaveTo)
        GoTo CleanUp
      End If

    End If

    ' An empty or non-numeric timeout is rejected. The value is in seconds, so "30" becomes 30000
    ' ms.
    If Not IsNumeric(vbNETTimeout) Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, 0, "The selected timeout value """ & vbNETTimeout & """ is not numeric")
      End If
      mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "The selected timeout value """ & vbNETTimeout & """ is not numeric.", False)
      GoTo CleanUp
    Else
      intNETTimeout = CInt(vbNETTimeout)
      'multiply the seconds by 1000 to pass milliseconds to the CompileExecuteCode function
      intNETTimeout = intNETTimeout * 1000
    End If

    ' Splitting on vbLf alone leaves a trailing vbCr on CRLF lines; Trim removes it for the
    ' StartsWith test.
    arrStrings = vbNETCode.Split(vbLf)

    For Each strLine As String In arrStrings
      ' The line is uppercased and trimmed before it is compared with strFUNCTION_SETVAR.
      If strLine.ToUpper.Trim.StartsWith(strFUNCTION_SETVAR) Then

        Dim intCommaIndex As Integer = 0
        Dim strVarName As String = String.Empty
        Dim strVarValue As String = String.Empty
        Dim strNewLine As String = String.Empty

        intCommaIndex = strLine.IndexOf("(")
        ' The name is the text between the first "(" and the next ","; for a line S("Total", 2+3),
        ' where S is the text of strFUNCTION_SETVAR, it is "Total" with its quotes. A line without
        ' these marks gives a negative length, and the exception sends control to the handler.
        strVarName = strLine.Substring(intCommaIndex + 1, strLine.IndexOf(",", intCommaIndex + 1) - intCommaIndex - 1).Trim

        ' The value is taken from the first comma in the line up to the next ")", so in the
        ' example above it is 2+3.
        intCommaIndex = strLine.IndexOf(",")
        strVarValue = strLine.Substring(intCommaIndex + 1, strLine.IndexOf(")", intCommaIndex + 1) - intCommaIndex - 1).Trim

        ' Builds System.Console.WriteLine("S"+Name+", "+ CStr(Value) +")"). The name is inserted
        ' as an expression, not as quoted text, so the example line prints S followed by Total,
        ' 5).
        strNewLine = String.Format("System.Console.WriteLine({0}{1}{2}{3}{4}{5}{6}{7}{8}{9}{10}{11}{12}){13})", Chr(34), strFUNCTION_SETVAR, Chr(34), "+", strVarName, "+", Chr(34), ", ", Chr(34), "+ CStr(", strVarValue, ") +", Chr(34), Chr(34))
        strLine = strLine.Replace(vbTab, "").Trim
        ' The tab-stripped, trimmed line is the text that gets replaced, so every identical
        ' occurrence in the code is rewritten, and the vbCr that Trim removed stays in the code.
        vbNETCode = vbNETCode.Replace(strLine, strNewLine)

        intCommaIndex = Nothing
        strVarName = Nothing
        strVarValue = Nothing
        strNewLine = Nothing
      End If
    Next

    ' The string returned by CompileExecuteCode is the result that CleanUp later saves.
    vbNETResult = Me.CompileExecuteCode(vbNETCode, intNETTimeout, "VisualBasic")
    ' A compile error or a timeout is recorded through Error_Action and returns False.
    Execute_VBNET = Not mobjRunSettings.Error_Action.ErrorOccurred

CleanUp:
    On Error Resume Next

    ' Runs on validation exits too, where the result is still empty, and after an unexpected
    ' error, where it holds the error text.
    If vbNETSaveToVariable Then
      mobjVariables.SetVariableValue(vbNETSaveTo, vbNETResult, True)
    End If

    arrStrings = Nothing
    mobjRunSettings.UpdateExecutionStatus("")

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, , intThreadId)
    End If
    Exit Function

ErrorHandler:

    Dim lngErrNum As Integer = Err.Number
    Dim strErrDesc As String = Err.Description

    ' The error text becomes the result, so the save variable receives "Error <number>:
    ' <description>".
    vbNETResult = "Error " & CStr(Err.Number) & ": " & Err.Description

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    End If

    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

    mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, System.Reflection.MethodBase.GetCurrentMethod)

    ' Unlike the other handlers, this one jumps straight to CleanUp, so nothing after the failing
    ' statement runs.
    GoTo CleanUp

  End Function

  ''' <summary>
  ''' Runs inline VBScript or a script file through mobjScriptEngine and returns the engine's
  ''' Boolean result, recording the engine's message when it fails.
  ''' </summary>
  Public Function Execute_VBScript(ByRef objAction As FOXProject.CAction) As Boolean

    Dim strVBScriptCode As String = String.Empty
    Dim strErrDescription As String = String.Empty
    Dim blnResult, blnIsFilePath As Boolean

    On Error GoTo ErrorHandler

    Execute_VBScript = False

    With objAction.ExtProp

      ' This flag decides whether the token-expanded text is treated as a file path or as source
      ' code.
      blnIsFilePath = .Value("VBSCRIPTSEEXTERNALFILE")

      If blnIsFilePath = True Then
        strVBScriptCode = .Value("VBSCRIPTEXTERNALFILEPATH")
      Else
        strVBScriptCode = .Value("VBSCRIPTCODE")
      End If

    End With

    strVBScriptCode = mobjEngine_Tokens.TranslateEntireString(strVBScriptCode)

    ' Clearing first keeps an earlier error on Error_Action from carrying into this run.
    mobjRunSettings.Error_Action.ClearError()

    If Not blnIsFilePath Then
      blnResult = mobjScriptEngine.Execute(strVBScriptCode, strErrDescription)
    Else
      blnResult = mobjScriptEngine.RunVBScriptFile(strVBScriptCode, strErrDescription)
    End If

    mobjRunSettings.UpdateExecutionStatus("")

    If blnResult = False Then
      mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, strErrDescription)
    End If

    Execute_VBScript = blnResult

    On Error Resume Next

    Exit Function

' After recording the error, the function returns the value last assigned to it, which is False
' unless the error came after the result was stored.
ErrorHandler:

    mobjRunSettings.Error_Action.SetUnexpectedError(Err.Number, Err.Description, System.Reflection.MethodBase.GetCurrentMethod)

  End Function

  ''' <summary>
  ''' Speaks the token-expanded text with a new CSpeech instance and records an action error if Talk
  ''' returns False.
  ''' </summary>
  Public Sub Execute_Voice(ByRef objAction As FOXProject.CAction)

    Dim objSpeech As CSpeech = Nothing
    Dim strText As String = String.Empty

    On Error GoTo ErrorHandler

    objSpeech = New CSpeech

    strText = objAction.ExtProp.Value("TEXTTOSPEAK")
    strText = mobjEngine_Tokens.TranslateEntireString(strText)

    With objSpeech
      If Not .Talk(strText, 1, 100) Then
        mobjRunSettings.Error_Action.SetError(genmActionErrorType.atErr_AppError, System.Reflection.MethodBase.GetCurrentMethod, "An error occurred while trying to use the voice engine.")
      End If
    End With

CleanUp:
    On Error Resume Next

    ' Releases the speech object on both the normal path and the error path.
    If Not objSpeech Is Nothing Then objSpeech = Nothing
    Exit Sub

ErrorHandler:

    Dim lngErrNum As Integer = Err.Number
    Dim strErrDesc As String = Err.Description

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    End If

    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    ' Errors are traced and printed only; nothing is recorded on Error_Action before execution
    ' resumes.
    Resume Next

  End Sub

  ''' <summary>
  ''' Clears the clipboard, shows the instructions, and then checks every 500 ms until the clipboard
  ''' holds data, the deadline passes, or the user breaks or stops the run. Returns True when the
  ''' loop ends through data, Break or Stop, and False on a timeout or a single failed check in
  ''' non-timeout mode.
  ''' </summary>
  Public Function Execute_WaitForClipboard(ByRef objAction As FOXProject.CAction) As Boolean

    Dim strInstructions As String = String.Empty
    Dim enuTiming As genmTiming = genmTiming.tmUndefined
    Dim enuCustomWaitUnit As genmCustomWaitUnit = genmCustomWaitUnit.cwuUndefined
    Dim objTimer As FOXTimer.CHighPerformanceTimer = Nothing
    Dim objSecTimer As FOXTimer.CHighPerformanceTimer = Nothing
    Dim strStatusMessage As String = String.Empty
    Dim dblWaitTime As Double = 0
    Dim dblCustomWaitUnitSeconds As Double = 0
    Dim dblTimeToWaitMs As Double = 0
    Dim dblMinutes As Double = 0
    Dim dblSeconds As Double = 0
    Dim dblHours As Double = 0
    Dim dblElapsed As Double = 0
    Dim blnTillSuccess As Boolean = False
    Dim dblUINTElapsed As Double = 0
    Dim dblUINTSeconds As Double = 0
    Dim dblUINTMinutes As Double = 0
    Dim dblUINTHours As Double = 0

    Dim blnTextIsAvailable As Boolean = False

    On Error GoTo ErrorHandler

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0)
    End If

    Execute_WaitForClipboard = False


    If objAction Is Nothing Then GoTo SafeExit

    With objAction.ExtProp

      If .PropertyExists("WIATFORCLIPBOARDINSTRUCTIONS") Then
        strInstructions = .Value("WIATFORCLIPBOARDINSTRUCTIONS")
      End If
      If .PropertyExists("TIMING") Then enuTiming = DirectCast(.Value("TIMING"), genmTiming)

      If enuTiming = genmTiming.tmCustomTime Then
        ' The wait time and its unit are read only for custom timing.
        If .PropertyExists("CUSTOMWAITTIME") Then dblWaitTime = .Value("CUSTOMWAITTIME")
        If .PropertyExists("CUSTOMWAITUNIT") Then enuCustomWaitUnit = DirectCast(.Value("CUSTOMWAITUNIT"), genmCustomWaitUnit)
      End If

    End With

    strInstructions = mobjCore.TranslateEntireString(strInstructions)


    ' Default timing waits 3 s (3000 ms) and sets the unit to seconds so the countdown below
    ' works. Custom timing converts the time to milliseconds, for example 2 min gives 120000.
    ' Till-success sets no deadline, and other timings leave dblTimeToWaitMs at 0.
    Select Case enuTiming
      Case genmTiming.tmDefault
        enuCustomWaitUnit = genmCustomWaitUnit.cwuSec
        dblWaitTime = 3
        dblTimeToWaitMs = dblWaitTime * 1000
      Case genmTiming.tmTillSuccess
        blnTillSuccess = True
      Case genmTiming.tmCustomTime
        Select Case enuCustomWaitUnit
          Case genmCustomWaitUnit.cwuHours
            dblTimeToWaitMs = dblWaitTime * 1000 * 60 * 60
          Case genmCustomWaitUnit.cwuMin
            dblTimeToWaitMs = dblWaitTime * 1000 * 60
          Case genmCustomWaitUnit.cwuSec
            dblTimeToWaitMs = dblWaitTime * 1000
        End Select
    End Select

    ' The clipboard is emptied first, so data already on it cannot end the wait immediately.
    Call Me.Execute_ClearClipboard()

    If mobjSessionSettings.OpMode = genmOpMode.forOpModeTest Then
      mobjWin32Helper.ActivateWindow(mobjSessionSettings.FTAppHandle)
    End If

    mobjWin32Helper.SetFocus(mobjSessionSettings.FTAppHandle)

    ' The message box is modal, and the timer starts only after it is dismissed, so the time spent
    ' reading is not counted.
    MsgBox(strInstructions, vbInformation, "Information")

    objTimer = New FOXTimer.CHighPerformanceTimer
    objSecTimer = New FOXTimer.CHighPerformanceTimer

    objTimer.StartTimer()

    Do While True

      ' Audio, a file list, an image or text each count as a value.
      If Clipboard.ContainsAudio() OrElse Clipboard.ContainsFileDropList() OrElse Clipboard.ContainsImage OrElse Clipboard.ContainsText Then
        blnTextIsAvailable = True
      End If

      If blnTextIsAvailable Then
        If Not mobjDiag Is Nothing Then
          If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The clipboard has a Value.")
        End If

        Exit Do
      Else
        If Not mobjDiag Is Nothing Then
          If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The clipboard does not have a value!")
        End If
      End If

      ' Non-timeout mode checks only once and leaves with False if the clipboard is empty.
      If enuTiming = genmTiming.tmNonTimeout Then GoTo SafeExit

      dblElapsed = objTimer.GetElapsedMillisecs

      strStatusMessage = "Waiting for clipboard to contain a value: "

      If Not blnTillSuccess Then
        ' When the deadline is reached, the method leaves through SafeExit without setting True.
        If dblElapsed >= dblTimeToWaitMs Then GoTo SafeExit
        Select Case enuCustomWaitUnit
          Case genmCustomWaitUnit.cwuSec
            ' Remaining time is split into parts. For a 2 min wait with 45500 ms elapsed, 74500 ms
            ' remain: seconds = 75, minutes = 1 and hours = 0, so the parts below become 1 minute
            ' and 15 seconds.
            dblSeconds = Math.Ceiling((dblWaitTime * 1000 - dblElapsed) / 1000)
            dblMinutes = Math.Floor((dblWaitTime * 1000 - dblElapsed) / 60000)
            dblHours = Math.Floor((dblWaitTime * 1000 - dblElapsed) / 3600000)
          Case genmCustomWaitUnit.cwuMin
            dblSeconds = Math.Ceiling((dblWaitTime * 1000 * 60 - dblElapsed) / 1000)
            dblMinutes = Math.Floor((dblWaitTime * 1000 * 60 - dblElapsed) / 60000)
            dblHours = Math.Floor((dblWaitTime * 1000 * 60 - dblElapsed) / 3600000)
          Case genmCustomWaitUnit.cwuHours
            dblSeconds = Math.Ceiling((dblWaitTime * 1000 * 60 * 60 - dblElapsed) / 1000)
            dblMinutes = Math.Floor((dblWaitTime * 1000 * 60 * 60 - dblElapsed) / 60000)
            dblHours = Math.Floor((dblWaitTime * 1000 * 60 * 60 - dblElapsed) / 3600000)
        End Select

        dblUINTMinutes = dblMinutes - dblHours * 60
        dblUINTSeconds = dblSeconds - dblUINTMinutes * 60 - dblHours * 60 * 60

        ' Rounding seconds up can produce 60. For a 60 s wait with 200 ms elapsed, seconds = 60
        ' and minutes = 0, which becomes 1 minute 0 seconds and shows as "1 minute remaining".
        If dblUINTSeconds = 60 Then
          dblUINTMinutes += 1
          dblUINTSeconds = 0
        End If
        If dblUINTMinutes = 60 Then
          dblHours += 1
          dblUINTMinutes = 0
        End If

        If dblHours > 0 Then
          strStatusMessage = strStatusMessage & CStr(dblHours) & " hour" & IIf(dblHours <> 1, "s ", " ")
        End If
        If dblUINTMinutes > 0 Then
          strStatusMessage = strStatusMessage & CStr(dblUINTMinutes) & " minute" & IIf(dblUINTMinutes <> 1, "s ", " ")
        End If


        If dblUINTSeconds > 0 Then
          strStatusMessage = strStatusMessage & CStr(dblUINTSeconds) & " second" & IIf(dblUINTSeconds <> 1, "s ", " ")
        End If
        If dblHours > 0 OrElse dblUINTMinutes > 0 OrElse dblUINTSeconds > 0 Then strStatusMessage = strStatusMessage & "remaining"
      Else
        ' Elapsed mode shows no text below 1 s. For 3725000 ms, 3725 s gives 62 minutes and 5
        ' seconds, which becomes 1 hour 2 minutes 5 seconds; exactly 60 minutes still shows as
        ' minutes because the test is greater than 60.
        dblUINTElapsed = Math.Floor(dblElapsed / 1000)
        If dblUINTElapsed < 1 Then
          strStatusMessage = ""
        ElseIf dblUINTElapsed >= 60 Then
          dblUINTMinutes = Math.Floor(dblUINTElapsed / 60)
          dblUINTElapsed = Math.Floor(dblUINTElapsed Mod 60)
          If dblUINTMinutes > 60 Then
            dblUINTHours = Math.Floor(dblUINTMinutes / 60)
            dblUINTMinutes = Math.Floor(dblUINTMinutes Mod 60)
            strStatusMessage = strStatusMessage & CStr(dblUINTHours) & " hour" & IIf(dblUINTHours <> 1, "s ", " ") & CStr(dblUINTMinutes) & " minute" & IIf(dblUINTMinutes <> 1, "s ", " ") & CStr(dblUINTElapsed) & " second" & IIf(dblUINTElapsed <> 1, "s", "") & " elapsed"
          Else
            strStatusMessage = strStatusMessage & CStr(dblUINTMinutes) & " minute" & IIf(dblUINTMinutes <> 1, "s ", " ") & CStr(dblUINTElapsed) & " second" & IIf(dblUINTElapsed <> 1, "s", "") & " elapsed"
          End If
        Else
          strStatusMessage = strStatusMessage & CStr(dblUINTElapsed) & " second" & IIf(dblUINTElapsed <> 1, "s", "") & " elapsed"
        End If
      End If

      Call mobjRunSettings.UpdateExecutionStatus(strStatusMessage)

      ' DoEvents lets the interface repaint and register Break clicks while the loop runs.
      Application.DoEvents()

      ' Break and Stop leave the loop through the normal path, so the function still returns True.
      If mobjRunSettings.BreakButtonClicked Then Exit Do
      If mobjRunSettings.RunState = genmRunState.rsStop Then Exit Do

      objSecTimer.Pause(500)

    Loop

    Execute_WaitForClipboard = True

' Reached directly by the null-action exit, the timeout and the non-timeout check; these paths
' skip the True assignment.
SafeExit:
    On Error Resume Next

    objTimer = Nothing
    objSecTimer = Nothing
    Call mobjRunSettings.UpdateExecutionStatus("")

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0)
    End If
    Exit Function

ErrorHandler:
    Dim lngErrNum As Integer = Err.Number
    Dim strErrDesc As String = Err.Description

    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
    End If

    MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

    ' Resume Next continues after the failing statement, which can keep the loop running.
    Resume Next

  End Function


#End Region

End Class
