Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Management.Automation
Imports System.Windows.Forms

Imports Microsoft.Win32
Imports Newtonsoft.Json

Imports FOXBrowser.CBrowser
Imports FOXLanguage

Partial Public Class CTarget_NoTarget
    Implements IDisposable

#Region " CLASS LEVEL VARIABLES AND CONSTANTS "

    ' VARIABLES SPECIFIC TO FUNCTIONS IN THIS CLASS MODULE - PLEASE PUT A COMMENT NEXT TO EACH VARIABLE INDICATING WHAT FUNCTION IT IS CONNECTED TO.

    ' OBJECTS USED BY THIS MODULE


#End Region 'CLASS LEVEL VARIABLES AND CONSTANTS

#Region " EVENTS "


#End Region 'EVENTS

#Region " EXECUTE FUNCTIONS "

    ''' <summary>
    ''' Reads the action's C# settings, validates them in a fixed order (script file, non-empty
    ''' code, destination variable, timeout), rewrites marker lines into console output, then hands
    ''' the code to CompileExecuteCode. The first failed check records an error through Error_Action
    ''' and jumps to Finish. The function then keeps its default False, because only the line after
    ''' CompileExecuteCode assigns a result.
    ''' </summary>
    Public Function Execute_CSharp(ByRef objAction As FOXProject.CAction) As Boolean
        ' *******************************************************************
        ' 'Description: This method runs the C# code of the action, taken from the code field or from a script file.
        ' 'Notes:
        ' *******************************************************************
        Dim intThreadID As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        ' Initialised to Nothing, which is the enum's zero value; when CSHARPMETHOD is absent the
        ' code field is used, because only ScriptFile triggers the file read.
        Dim enmCSharpMethod As FOXEnum.genmCSharpMethod = Nothing
        Dim strTimerString As String = String.Empty
        Dim strTimeOut As String = String.Empty
        Dim intTimerValue As Integer = 0
        Dim strCSharpFile As String = String.Empty
        Dim strCSharpCode As String = String.Empty
        ' Nothing makes this False, so the result is saved only when CSHARPSAVERESULT is present
        ' and true.
        Dim blnSaveResult As Boolean = Nothing
        Dim strSaveResultTo As String = String.Empty
        Dim strResult As String = String.Empty

        Dim objCache As FOXCore.CProperties = Nothing


        Dim strCode() As String = Nothing

        On Error GoTo ErrHandler

        ' Paired with AddTraceExit at the Finish block, which every exit path reaches.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.Black, intThreadID)


        ' The status text set here is cleared again in the Finish block.
        mobjRunSettings.UpdateExecutionStatus("Running C# Code...")

        '   Assign the properties of this action to simple variables.
        objCache = objAction.ExtProp
        ' Each setting is read only if present, and every string setting is expanded through the
        ' token engine before use, so tokens in the timeout, file path, code and variable name are
        ' resolved here.
        If objCache.PropertyExists("CSHARPMETHOD") Then enmCSharpMethod = CType(objCache.Value("CSHARPMETHOD"), FOXEnum.genmCSharpMethod)
        If objCache.PropertyExists("CSHARPTIMEOUT") Then strTimeOut = CType(objCache.Value("CSHARPTIMEOUT"), String) : strTimeOut = mobjEngine_Tokens.TranslateEntireString(strTimeOut, False, False)
        If objCache.PropertyExists("CSHARPFILE") Then strCSharpFile = CType(objCache.Value("CSHARPFILE"), String) : strCSharpFile = mobjEngine_Tokens.TranslateEntireString(strCSharpFile, False, False)
        If objCache.PropertyExists("CSHARPCODE") Then strCSharpCode = CType(objCache.Value("CSHARPCODE"), String) : strCSharpCode = mobjEngine_Tokens.TranslateEntireString(strCSharpCode, False, False)
        If objCache.PropertyExists("CSHARPSAVERESULT") Then blnSaveResult = CType(objCache.Value("CSHARPSAVERESULT"), Boolean)
        If objCache.PropertyExists("CSHARPSAVERESULTTO") Then strSaveResultTo = CType(objCache.Value("CSHARPSAVERESULTTO"), String) : strSaveResultTo = mobjEngine_Tokens.TranslateEntireString(strSaveResultTo, False, False)

        ' The property cache is no longer needed once every setting has been copied into a local.
        objCache = Nothing

        ' Checking if Script File is used
        If enmCSharpMethod = FOXEnum.genmCSharpMethod.ScriptFile Then

            ' A missing file records an ActionFailure and skips everything else, including the
            ' empty-code check.
            If Not FileIO.FileSystem.FileExists(strCSharpFile) Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), 0, "The script file does not exist: " + strCSharpFile, 0, FOXEnum.genmTraceLineColor.Red, -1)
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "The script file does not exist: " + strCSharpFile, False)
                GoTo Finish
            End If

            ' The file contents replace whatever was in the code field and get the same token
            ' expansion as inline code.
            strCSharpCode = System.IO.File.ReadAllText(strCSharpFile)
            strCSharpCode = mobjEngine_Tokens.TranslateEntireString(strCSharpCode, False, False)
        End If

        ' Runs after the file read, so an empty script file fails here just as an empty code field
        ' does.
        If strCSharpCode = String.Empty Then
            '   The code field is empty.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), 0, "The code field is empty", 0, FOXEnum.genmTraceLineColor.Red, -1)
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "The code field is empty.", False)
            GoTo Finish
        End If

        ' The destination variable must already exist; it is checked before any code runs, so a
        ' bad name fails early rather than after execution.
        If blnSaveResult Then
            If Not mobjVariables.VariableExists(strSaveResultTo) Then
                '   The variable cannot be found.
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), 0, "The selected variable """ + strSaveResultTo + """ does not exist", 0, FOXEnum.genmTraceLineColor.Red, -1)
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod(), strSaveResultTo, False)
                GoTo Finish
            End If
        End If

        '   Go from strTimeOut to intTimerValue.
        If Not IsNumeric(strTimeOut) Then
            '   The timeout is not valid.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), 0, "The selected timeout value """ + strTimeOut + """ is not numeric", 0, FOXEnum.genmTraceLineColor.Red, -1)
            ' IsNumeric returns False for an empty string, so a missing CSHARPTIMEOUT setting also
            ' ends up here.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "The selected timeout value """ + strTimeOut + """ is not numeric.", False)
            GoTo Finish
        Else
            '   Convert the string into an integer.
            intTimerValue = CType(strTimeOut, Integer)
        End If

        '   Convert from seconds to milliseconds.
        intTimerValue = (intTimerValue * 1000)

        ' Splitting on line feed only leaves a trailing carriage return on each line of CRLF text;
        ' the Trim calls below remove it before matching.
        strCode = strCSharpCode.Split(vbLf)

        ' Each line is checked for the variable-setting marker, and each marker statement is
        ' replaced in strCSharpCode by a Console.WriteLine call, so values reach the host as
        ' printed text.
        For Each item As String In strCode

            ' The line is upper-cased and trimmed before the comparison, so leading indentation
            ' does not stop a match.
            If item.ToUpper.Trim.StartsWith(strFUNCTION_SETVAR) Then

                Dim subStringStartIndex = 0
                Dim variableName As String = String.Empty
                Dim variableValue As String = String.Empty
                Dim generatedCommand As String = String.Empty

                ' The variable name is the text between the first "(" and the next ","; the value
                ' is the text between the first "," and the ")" that follows it. For the text
                ' ("Total", count), the name is "Total" with its quotes and the value is count.
                subStringStartIndex = item.IndexOf("(")
                variableName = item.Substring(subStringStartIndex + 1, item.IndexOf(",", subStringStartIndex + 1) - subStringStartIndex - 1).Trim
                subStringStartIndex = item.IndexOf(",")
                variableValue = item.Substring(subStringStartIndex + 1, item.IndexOf(")", subStringStartIndex + 1) - subStringStartIndex - 1).Trim

                ' The format builds System.Console.WriteLine("marker"+name+", "+
                ' Convert.ToString(value) +")"). With the example above, running it prints the
                ' marker, Total, a comma and space, the text of count, and a closing parenthesis.
                ' The name is inserted as a C# expression, not as literal text.
                generatedCommand = String.Format("System.Console.WriteLine({0}{1}{2}{3}{4}{5}{6}{7}{8}{9}{10}{11}{12}){13});", ControlChars.Quote, strFUNCTION_SETVAR, ControlChars.Quote, "+", variableName, "+", ControlChars.Quote, ", ", ControlChars.Quote, "+ Convert.ToString(", variableValue, ") +", ControlChars.Quote, ControlChars.Quote)

                ' Tabs and surrounding whitespace, including a trailing carriage return, are
                ' stripped so that the search text matches the statement as it appears in the
                ' code.
                item = item.Replace(vbTab, "").Trim

                ' Replace acts on the whole code string, so every identical occurrence of this
                ' statement is rewritten at once.
                strCSharpCode = strCSharpCode.Replace(item, generatedCommand)

                ' Resets the per-line locals before the next iteration.
                subStringStartIndex = 0
                variableName = Nothing
                variableValue = Nothing
                generatedCommand = Nothing
            End If

        Next

        ' intTimerValue is in milliseconds by now; for example, a timeout of "30" becomes 30000.
        ' CompileExecuteCode returns the text that becomes the saved result.
        strResult = CompileExecuteCode(strCSharpCode, intTimerValue, "CSharp")
        ' A compile error or a timeout is recorded through Error_Action and returns False.
        Execute_CSharp = Not mobjRunSettings.Error_Action.ErrorOccurred

        ' Storing the result
Finish:
        ' Errors during cleanup are ignored so they cannot re-enter ErrHandler and loop.
        On Error Resume Next
        ' Runs on every path, including the early validation exits and the error handler.
        ' strResult is then either empty, the execution output, or the "Error n: description" text
        ' built in ErrHandler.
        If blnSaveResult Then mobjVariables.SetVariableValue(strSaveResultTo, strResult, True)

        ' Erase releases the array of split lines.
        Erase strCode

        mobjRunSettings.UpdateExecutionStatus("")

        ' When diagnostics are absent, the exit trace is skipped but the cleanup above has already
        ' run.
        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.Black, intThreadID)
        Exit Function

ErrHandler:
        ' Err is captured into locals first because the trace and print calls that follow could
        ' change it.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' This text is what the destination variable receives when saving is on, so a script can
        ' see why the action failed.
        strResult = "Error " + CStr(Err.Number) + ": " + Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.Red, -1)
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Recording the unexpected error here leaves the return value False; control then goes to
        ' Finish for the save and cleanup.
        mobjRunSettings.Error_Action.SetUnexpectedError(intErrNumber, strErrDescription, System.Reflection.MethodBase.GetCurrentMethod())
        GoTo Finish

    End Function

    ''' <summary>
    ''' Shows a wait cursor while the sound from the action's properties plays, waiting for it to
    ''' finish only if the wait flag is set.
    ''' </summary>
    Public Function Execute_Sound(ByRef objAction As FOXProject.CAction) As Boolean
        ' Executes the play sound action.
        Dim objCache As FOXCore.CProperties
        ' The current cursor is kept so it can be restored after playback.
        Dim oldCursor As Cursor
        Dim enmSoundToPlay As FOXEnum.genmSounds
        Dim blnWaitForSoundFinishToPlay As Boolean

        On Error GoTo ErrHandler

        oldCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' Copy properties to variables.
        objCache = objAction.ExtProp
        ' Both property names come from the constants table, and neither is checked with
        ' PropertyExists before being read.
        enmSoundToPlay = CType(objCache.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConstant.propSOUNDTOPLAY)), FOXEnum.genmSounds)
        blnWaitForSoundFinishToPlay = CType(objCache.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConstant.propWAITFORSOUNDFINISHTOPLAY)), Boolean)
        objCache = Nothing

        ' Play the sound.
        mobjSound.PlaySound(enmSoundToPlay, blnWaitForSoundFinishToPlay, False, "")

        ' The End.
        On Error Resume Next
        ' Restores the cursor saved before playback.
        Cursor.Current = oldCursor
        Exit Function

' Resume Next continues with the statement after the failing one, so the cursor restore still runs
' after an error.
ErrHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description, 0, FOXEnum.genmTraceLineColor.Red, -1)
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps the action type to a report type and asks any DisplayReport handler to show it.
    ''' </summary>
    Public Sub Execute_PrintReport(ByRef objAction As FOXProject.CAction)

        ' Holds the cursor to restore once the report request has been raised.
        Dim oldCursor As Cursor = Cursors.Default


        On Error GoTo ErrHandler

        ' Set the cursor icon.
        oldCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' Made seperate function calls lighter by pulling all property retrieval out
        ' and putting them in the main function.
        Dim objCache As FOXCore.CProperties = objAction.ExtProp
        ' Starts at the enum's zero value, which stays in place for any action type not listed
        ' below.
        Dim enmReportType As FOXEnum.genmReportType = Nothing

        ' Two action types fix the report type. The activity-log action takes it from the
        ' REPORTTYPE property instead, so that choice depends on the action's settings.
        Select Case objAction.ActionType
            Case FOXEnum.genmAction.actionPRINT_REPORT_PARAMETERS
                enmReportType = FOXEnum.genmReportType.ParameterReport
            Case FOXEnum.genmAction.actionPRINT_REPORT_LATEST_RESULT
                enmReportType = FOXEnum.genmReportType.LatestResults
            Case FOXEnum.genmAction.actionPRINT_REPORT_ACTIVITY_LOG
                ' The stored property value is converted straight to the report-type enum without
                ' a range check.
                enmReportType = CType(objCache.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConstant.propREPORTTYPE)), FOXEnum.genmReportType)
        End Select

        ' Comparing with Nothing compares with zero, so an unmapped action or a zero report type
        ' raises no event.
        If Not enmReportType = Nothing Then RaiseEvent DisplayReport(enmReportType, True, "")

        objCache = Nothing

        ' The End.
        On Error Resume Next
        ' Restores the cursor saved at the start of the method.
        Cursor.Current = oldCursor
        Exit Sub

ErrHandler:
        ' As in the other handlers, Resume Next continues after the failing statement, so the
        ' cursor is still restored.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description, 0, FOXEnum.genmTraceLineColor.Red, -1)
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' The destination is resolved from its token into a name and a type. The running check fills
    ''' blnResult, which is then written in a form that suits the destination: a database field of
    ''' the current record or a variable.
    ''' </summary>
    Public Sub Execute_ProcessExists(ByRef objAction As FOXProject.CAction)
        '   Determines if a given Process is running and stores the result in a provided Control or Variable.
        Dim strTarget As String = String.Empty
        Dim strProcess As String = String.Empty
        ' Passed to IsProcessRunning but not read afterwards.
        Dim hWnd As IntPtr = IntPtr.Zero
        ' Nothing makes this False, so it stays False unless the process is found.
        Dim blnResult As Boolean = Nothing
        Dim strTokenName As String = String.Empty
        ' Starts at -1, so unless GetInfoFromToken sets a recognised token type, the Case Else
        ' branch reports an invalid destination.
        Dim enmTokenType As FOXEnum.genmTokenType = -1

        Dim strDatabaseName As String = String.Empty
        Dim strFieldName As String = String.Empty

        On Error GoTo ErrHandler

        '   Use the correct variable for Process name.
        strProcess = CType(objAction.ExtProp.Value("PROCESSEXISTS_PROCESS"), String)
        ' The destination is reduced to its last token so that GetInfoFromToken can read the
        ' token's name and type.
        strTarget = CType(objAction.ExtProp.Value("PROCESSEXISTS_SENDRESULTO"), String)
        strTarget = mobjEngine_Tokens.TranslateDownToLastToken(strTarget)

        With mobjEngine_Tokens
            '   Convert the Process name.
            strProcess = .TranslateEntireString(strProcess, False, False)

            '   Get the result.
            .GetInfoFromToken(strTarget, strTokenName, strDatabaseName, strFieldName, enmTokenType, Nothing, "")
        End With

        '   Determine if the Process is running or not.
        If mobjWin32Helper.IsProcessRunning(strProcess, hWnd) Then blnResult = True

        ' Only database-field and variable tokens are accepted; any other token type is reported
        ' as an invalid destination.
        Select Case enmTokenType
            Case FOXEnum.genmTokenType.DatabaseField
                '   Process exists is going to a Database Field.
                If mobjDataEng.RecIsNothing() Then
                    '   The Database Field cannot be found because the there is no current Record.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.RecordNothing, System.Reflection.MethodBase.GetCurrentMethod(), "", False)
                ElseIf Not mobjDataEng.FieldExists(strTokenName) Then
                    '   The field cannot be found.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.FieldNotFound, System.Reflection.MethodBase.GetCurrentMethod(), strTokenName, False)
                ElseIf mobjDataEng.IsProtectedField(strTokenName) Then
                    '   Check the database and field exist and that the field is not protected.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), mobjLanguage.Lang("TARGET_GENERAL_ERROR_PROTECTEDFIELD", FOXEnum.genmLanguage.EnglishUSA).Replace("~#1", strTokenName), False)
                Else
                    '   The field exists and is not protected, save the result to the field.
                    Dim intFieldType As Integer = mobjDataEng.FieldType(strTokenName, False)
                    ' The field's type decides the stored form. A Boolean field gets the flag
                    ' itself, a Char field gets the words TRUE or FALSE, and the listed numeric
                    ' codes get 1 or 0.
                    Select Case intFieldType
                        Case FOXEnum.genmDatabaseFieldType.Boolean
                            If Not mobjDataEng.SetFieldVal(strTokenName, blnResult, True, False) Then
                                '   The value cannot be saved.
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "Failed to copy the Process exists result to the database field """ + strTokenName + """.", False)
                                Exit Sub
                            End If
                        ' For a Char field of size 3, the text is cut to "TRU" or "FAL" so the
                        ' value still fits the field.
                        Case FOXEnum.genmDatabaseFieldType.Char
                            Dim strValue As String = String.Empty
                            If blnResult Then strValue = "TRUE" Else strValue = "FALSE"
                            Dim intFieldSize As Integer = mobjDataEng.FieldSize(strTokenName, False)
                            If strValue.Length > intFieldSize Then
                                strValue = Left(strValue, intFieldSize)
                            End If
                            If Not mobjDataEng.SetFieldVal(strTokenName, strValue, True, False) Then
                                '   The value cannot be saved.
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "Failed to copy the Process exists result to the database field """ + strTokenName + """.", False)
                                Exit Sub
                            End If
                        ' Field types 2, 5, 8 and 9 land in this empty case, so nothing is written
                        ' and no error is recorded.
                        Case 2, 5, 8, 9
                        ' These field type codes receive the result as the integer 1 for running
                        ' and 0 for not running.
                        Case 3, 4, 6, 7, 19, 20, 21
                            ' Save the result to the Database Field.
                            Dim intValue As Integer = 0
                            If blnResult Then intValue = 1 Else intValue = 0
                            If Not mobjDataEng.SetFieldVal(strTokenName, intValue, True, False) Then
                                '   The value cannot be saved.
                                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "Failed to copy the Process exists result to the database field """ + strTokenName + """.", False)
                                Exit Sub
                            End If
                    End Select
                End If

            ' The Nothing check comes first so that VariableExists is never called on a missing
            ' variables object.
            Case FOXEnum.genmTokenType.Variable
                '   Process exists is going to a Variable.
                If mobjVariables Is Nothing Then
                    '   Report that the Variable could not be found.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod(), strTokenName, False)
                    Exit Sub
                ElseIf Not mobjVariables.VariableExists(strTokenName) Then
                    '   Report that the Variable could not be found.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.VariableNotFound, System.Reflection.MethodBase.GetCurrentMethod(), strTokenName, False)
                    Exit Sub
                End If
                ' Unlike the database path, the variable receives the Boolean itself rather than
                ' text or a number.
                If Not mobjVariables.SetVariableValue(strTokenName, blnResult, True) Then
                    '   Report that the result could not be saved.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "FAILED to save the result to the Variable.", False)
                    Exit Sub
                End If

            ' Reached when the token is neither a database field nor a variable, including when
            ' the token type is still -1.
            Case Else
                '   The target could not be identified.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.ActionFailure, System.Reflection.MethodBase.GetCurrentMethod(), "The destination for the Process exists is invalid.", False)
                Exit Sub
        End Select

        ' The End.
        On Error Resume Next
        ' Normal completion; the error paths above leave through their own Exit Sub after
        ' recording the error.
        Exit Sub

' Resume Next continues after the failing statement, so one failed step does not stop the rest of
' the method.
ErrHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description, 0, FOXEnum.genmTraceLineColor.Red, -1)
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region 'EXECUTE FUNCTIONS

End Class 'CTarget_NoTarget
