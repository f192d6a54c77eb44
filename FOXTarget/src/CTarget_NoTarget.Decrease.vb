Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports FOXDiag.modDiag
Imports FOXWin32API.WinAPI
Imports System.Runtime.InteropServices
Imports System.Windows.Automation
Imports System.Threading
Imports System.Linq
Imports System.ComponentModel

Partial Public Class CTarget_NoTarget

    'CTARGET_NOTARGET

    '**************************************************************************************
    '*************************  DECLARATIONS   ********************************************
    '**************************************************************************************
#Region "Fields"

#End Region


    '**************************************************************************************
    '*************************  ACTION METHODS  *******************************************
    '**************************************************************************************
#Region "ACTION METHODS"
#Region "VARIABLE"

    '------------------------------------------------------------------------------------------
    ' Method Name: Execute_CreateVariable
    '------------------------------------------------------------------------------------------
    ' Description:
    '       Create static user variable in a script.
    ' Input parameters:
    '       + objAction:
    ' Output parameters:
    '       None

    ' Pseudo code:
    ' * Get selected variable name.
    ' * Validate variable name is not an empty string.
    ' * validate variable name.
    ' * Check whether we already created the maximum number of variables. If so, then variable not created.
    ' * Check whether we will overwrite the variable. If so, delete it from"ActiveObject.Variableline.
    ' * Generate new variable.

    ' -----------------------------------------------------------------
    '  Date   |            Description 
    '-----------------------------------------------------------------
    ' 01/11/10| Creation 
    ' 18/05/11| 32-bit Action.
    ' 19/05/11| Task#8833: don't restart a cycle, while invoking the subsript.
    ' 26/05/11| Task #7152. Storing culture info for static variable.
    ' 02/06/11| 31337: Action parameter change.
    ' 14/06/11| Task #9890: Updated the function to read encrypted text from .FPX file.
    ' 16/06/11| Task#10289: Modify help link
    ' 17/11/11| Embed Commands in Script
    ' 20/01/14| Task 12477.
    ' 17/10/17| Task#23903 - Updated Exec_CreateVariable() to resolve execution issue.
    '  
    Public Sub Execute_CreateVariable(ByRef objAction As FOXProject.CAction)

        Const msubNAME As String = "Execute_CreateVariable"

        Dim strVariableName As String
        Dim strValue As String
        Dim enmVariableType As FOXEnum.genmVariableDataType
        Dim enmVariableCulture As FOXEnum.genmLanguage = FOXEnum.genmLanguage.NOTDEFINED
        Dim strInitialValue As String
        Dim blnEraseIfExist As Boolean
        Dim blnReachAllowedStaticVariables As Boolean
        Dim intMaxNumberOfAllowedStaticVariablesByScript As Integer
        Dim lngNotification As Integer
        Dim strNotification As String
        Dim strMessage As String

        On Error GoTo ErrHandler

        ' Only aCREATEVARIABLE is handled. Any other action type leaves without doing anything and
        ' reports no error.
        Select Case objAction.ActionType

            Case FOXEnum.genmActionType.aCREATEVARIABLE

                'Evaluate the maximum number of static variables that can be created in the project.
                intMaxNumberOfAllowedStaticVariablesByScript = mobjConst.GetConst(FOXConstants.CConstants.genmConst.c_MaxNumberOfAllowedStaticVariablesByScript)

                'Get selected variable name.
                strVariableName = objAction.ExtProp.Value("VARIABLENAME")
                ' Tokens are resolved before validation, so a name that translates to blank text
                ' is caught by the empty check.
                strVariableName = mobjEngine_Tokens.TranslateEntireString(strVariableName, False, False)
                strVariableName = strVariableName.Trim()

                'Validation Step1: Do not proceed if the variable name is *null*.
                If strVariableName = "" Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod, "The variable could not be created because no variable name was provided.", False)
                    GoTo ExitHandler
                End If

                'Validation Step2: Check whether the variable contains a dash. If yes, then the variable name is invalid.
                If InStr(1, strVariableName, "-") > 0 Then
                    ' InStr is 1-based and returns 0 when the dash is absent, so any position
                    ' above 0 means a dash was found.
                    strMessage = "The variable could not be created because the variable name """ & strVariableName & """ is invalid." & vbNewLine & vbNewLine & "Variables names must not contain a dash."
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodBase.GetCurrentMethod, strMessage, False)
                    GoTo ExitHandler
                End If

                'Get if we have to overwrite the variable in case it already exists.
                blnEraseIfExist = objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConst.apVARIABLEOVERWRITE_VARIABLECREATEEDIT))

                'Validation Step3: Check if we have reached the allowed number of static variables that can be created by a script.
                '                  If so, then variable not created.
                blnReachAllowedStaticVariables = False

                'If we created more variables than the allowed number per script.
                If mobjVariables.Count > intMaxNumberOfAllowedStaticVariablesByScript Then
                    ' Above the limit, even replacing an existing variable is refused, because
                    ' deleting one would still leave the count over the limit.
                    blnReachAllowedStaticVariables = True
                ElseIf mobjVariables.Count = intMaxNumberOfAllowedStaticVariablesByScript _
                      AndAlso mobjVariables.VariableExists(strVariableName) = False Then
                    ' At the limit, a name that already exists is still allowed. With overwrite
                    ' on, the old variable is deleted and the new one added, so the count stays at
                    ' the limit. Example: limit 50, Count 50, existing name with overwrite gives
                    ' Count 50 again.
                    blnReachAllowedStaticVariables = True
                End If

                'If the maximum number of allowed static variables has been reached, then return a warning.
                If blnReachAllowedStaticVariables Then
                    strMessage = "Unable to create the variable because the maximum number of variables that can be generated by the script (" _
                                 & CStr(intMaxNumberOfAllowedStaticVariablesByScript) & ") has been reached. However, you may create more variables manually."
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodBase.GetCurrentMethod, strMessage, False)
                    GoTo ExitHandler
                End If

                'Validation Step4: Check if the variable already exists.
                If mobjVariables.VariableExists(strVariableName) = True Then
                    'If we don't overwrite, then we are done.
                    If blnEraseIfExist = False Then
                        mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodBase.GetCurrentMethod, "Unable to create the variable because a variable named """ & strVariableName & """ already exists.", False)
                        GoTo ExitHandler
                        'Otherwise, delete it.
                    Else
                        ' The existing variable is removed before the new value, type and initial
                        ' value are read. If any later step fails, no variable is left under this
                        ' name.
                        mobjVariables.DeleteVariable(strVariableName, True)
                    End If
                End If

                'Get the control's selected value.
                strValue = objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConst.apVARIABLEVALUE_VARIABLECREATEEDIT))
                strValue = mobjEngine_Tokens.TranslateEntireString(strValue, False, False)
                strValue = Trim(strValue)

                'Get the variable type.
                enmVariableType = objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConst.apVARIABLECLASS_VARIABLECREATEEDIT))

                'Get the culture id of the variable.
                If objAction.ExtProp.PropertyExists("VARIABLECULTURE") Then
                    enmVariableCulture = objAction.ExtProp.Value("VARIABLECULTURE")
                End If

                strInitialValue = objAction.ExtProp.Value(mobjConst.GetConst(FOXConstants.CConstants.genmConst.apVARIABLEINITIALVALUE_VARIABLECREATEEDIT))
                ' The initial value is translated but not trimmed, unlike strValue above.
                strInitialValue = mobjEngine_Tokens.TranslateEntireString(strInitialValue, False, False)

                'Create new variable.
                If mobjVariables.AddVariableByName(strVariableName, enmVariableType, enmVariableCulture, strInitialValue, strValue, True) = False Then
                    ' This runs after any existing variable has already been deleted above.
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(), "Failed to create the variable.", False)
                    GoTo ExitHandler
                End If
        End Select

ExitHandler:
        On Error Resume Next
        Exit Sub

ErrHandler:
        lngNotification = Err.Number
        strNotification = Err.Description
        ' The trace entry is written only when tracing is on. MyPrintErr below always runs.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNotification, strNotification, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngNotification, strNotification)
        ' Resume Next continues with the statement after the one that raised. The remaining steps
        ' of the action still run after the error is reported.
        Resume Next

    End Sub

    '------------------------------------------------------------------------------------------
    ' Method Name: Execute_CredentialExists
    '------------------------------------------------------------------------------------------
    ' Description:
    '       Executes the "Credential Exists" Action.
    ' Input parameters:
    '       + objAction: 
    ' Output parameters:
    '       None

    ' -----------------------------------------------------------------
    '  Date     |            Description 
    '-----------------------------------------------------------------
    ' 15/03/2018| Creation
    Public Sub Execute_CredentialExists(ByRef objAction As FOXProject.CAction)

        Const msubNAME As String = "Exec_CredentialExists"

        Dim strCredential As String = String.Empty
        Dim strSaveTo As String = String.Empty
        Dim lngNotification As Integer
        Dim strNotification As String

        On Error GoTo ErrHandler

        Select Case objAction.ActionType

            Case FOXEnum.genmActionType.aCREDENTIALEXISTS
                With objAction.ExtProp
                    If .PropertyExists("CREDENTIALEXISTS_CREDENTIAL") Then
                        strCredential = .Value("CREDENTIALEXISTS_CREDENTIAL")
                        strCredential = mobjCore.TranslateEntireString(strCredential).Trim()
                    End If

                    If .PropertyExists("CREDENTIALEXISTS_SAVETO") Then
                        strSaveTo = .Value("CREDENTIALEXISTS_SAVETO")
                        strSaveTo = mobjCore.TranslateEntireString(strSaveTo).Trim()
                    End If
                End With

                ' The destination is checked before the credential lookup, so a result is never
                ' written without a target. If the SAVETO property is absent, strSaveTo stays
                ' empty and that empty name is checked.
                If Not mobjVariables.VariableExists(strSaveTo) Then
                    mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableNotFound, System.Reflection.MethodInfo.GetCurrentMethod, strSaveTo, False)
                    GoTo ExitHandler
                End If

                ' The result is stored as the text "True" or "False", not as a Boolean value.
                If (Not mobjProject.Credentials.ExistsByName(strCredential)) Then
                    mobjProject.Variables.SetVariableValue(strSaveTo, "False", True)
                Else
                    mobjProject.Variables.SetVariableValue(strSaveTo, "True", True)
                End If

        End Select

ExitHandler:
        On Error Resume Next
        Exit Sub
ErrHandler:
        lngNotification = Err.Number
        strNotification = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNotification, strNotification, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngNotification, strNotification)
        ' Resume Next continues after the failing statement. For example, a failed lookup can
        ' still be followed by the SetVariableValue calls.
        Resume Next
    End Sub

    '----------------------------------------------------------------------------------
    ' Method Name: Execute_DDECommand
    '----------------------------------------------------------------------------------
    ' Description:
    '      Execute the DDE action.
    ' Input parameters: 
    '       + objAction: The DDECommand action object. 
    ' Output parameters: none

    ' Pseudo code:
    '      * Get the DDE command and channel.
    '      * Translate the DDE command.

    ' -----------------------------------------------------------------
    '  Date   |            Description
    '-----------------------------------------------------------------
    ' 19/04/07|   Creation.
    ' 21/03/08|   Bug 5649 - Added a call to DoCPL 
    ' 15/04/09|   Moved functionality to separate object.
    ' 18/05/11| 32-bit Action.
    ' 19/05/11| Task#8833: don't restart a cycle, while invoking the subsript.
    ' 16/06/11| Task#10289: Modify help link.
    ' 17/11/11| Embed Commands in Script
    ' 15/03/13| Task #11000 Fixed the goto specific step
    '         |   from specific action functionality issue.
    '-----------------------------------------------------------------
    Public Sub Execute_DDECommand(ByRef objAction As FOXProject.CAction)

        Const msubNAME As String = "Exec_DDECommand"

        Dim strDDECommand As String
        Dim lngNotification As Integer
        Dim strNotification As String

        On Error GoTo ErrHandler

        ' Unlike the other actions here, the action type is not checked. Any action passed in
        ' raises the event.
        With objAction.ExtProp
            'Get the DDE command.
            strDDECommand = .Value("DDECOMMAND")
            strDDECommand = mobjEngine_Tokens.TranslateEntireString(strDDECommand, False, False)

            ' Only the command is translated. The channel is passed exactly as stored. RaiseEvent
            ' does nothing when no handler is attached.
            RaiseEvent SendDDECommand(strDDECommand, .Value("DDECHANNEL"))
        End With

        ' Exit Sub keeps normal execution from falling into the error handler.
        Exit Sub
ErrHandler:
        lngNotification = Err.Number
        strNotification = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngNotification, strNotification, 0, FOXEnum.genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngNotification, strNotification)
        ' Resume Next goes back to the statement after the one that failed, which leads on to Exit
        ' Sub.
        Resume Next
    End Sub

    '----------------------------------------------------------------------------------
    ' Method Name: Execute_DecreaseField
    '----------------------------------------------------------------------------------
    ' Description:
    '       Execute the DecreaseField action.
    ' Input parameters: 
    '       + objAction: The action to be executed.
    ' Output parameters: 
    '       True if success and False otherwise.

    ' -----------------------------------------------------------------
    '  Date   |            Description
    '-----------------------------------------------------------------
    ' 01/06/11| Creation.
    ' 29/06/11| Task #10197: Updated the function to set the value
    '         | based on the culture of the field.
    ' 06/12/11| DsnSup#2749: Negative values into the decrement.
    Public Function Execute_DecreaseField(ByRef objAction As FOXProject.CAction) As Boolean

        Dim strField As String = String.Empty
        Dim strDecrementBy As String = String.Empty
        Dim strFieldValue As String = String.Empty
        Dim dblFieldValue As Double = 0
        Dim dblDecrementBy As Double = 0
        Dim initialCulture As System.Globalization.CultureInfo = Nothing
        Dim blnHasResolvedVariables As Boolean = False

        ' Every early exit below returns False. Only a completed SetFieldVal sets True.
        On Error GoTo Error_GoTo

        'By default failure.
        Execute_DecreaseField = False

        'Store the current thread culture, because we will change it for getting the correct value.
        initialCulture = System.Threading.Thread.CurrentThread.CurrentCulture

        'Get the field name.
        strField = CStr(objAction.ExtProp.Value("FIELD")).Trim()
        strField = mobjEngine_Tokens.TranslateDownToLastToken(strField)

        'Validate field name.
        If Left(strField, 2) = CStr(mobjConst.GetConst(FOXConstants.CConstants.genmConst.c_FieldName)) Then
            ' Drops the two-character prefix and the final character, keeping the name between
            ' them. Example: a 12-character string yields characters 3 to 11, 9 characters.
            strField = Mid(strField, 3, Len(strField) - 3)
            strField = mobjCore.TranslateEntireString(strField).Trim()
            If Not mobjDataEng.FieldExists(strField) Then
                'If the field does not exist ...
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aFieldError, System.Reflection.MethodInfo.GetCurrentMethod, strField, False)
                GoTo Error_GoTo_Exit
            End If
        Else
            'Invalid Destination.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(), "Invalid Destination.", False)
            ' Exit Function is enough here because the thread culture has not been changed yet.
            ' The result stays False.
            Exit Function
        End If

        'Get the value that will be used to decrement the field.
        strDecrementBy = objAction.ExtProp.Value("DECREMENTBY")

        ' The "[?" marker must be checked before translation, because TranslateEntireString
        ' replaces the token and the marker is gone afterwards. Only a value that came from a
        ' token is parsed as en-US below. A literal typed into the action is parsed with the
        ' thread culture.
        If strDecrementBy.Contains("[?") Then
            blnHasResolvedVariables = True
        End If

        strDecrementBy = mobjEngine_Tokens.TranslateEntireString(strDecrementBy, False, False)

        'Validate the decrement value.
        If Not IsNumeric(strDecrementBy) Then
            ' IsNumeric runs under the thread culture, before any switch to en-US. The value is
            ' accepted here by one culture and may be converted below under another.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(),
                                                  "The decrement value must be numeric.", False)
            GoTo Error_GoTo_Exit
        End If

        If blnHasResolvedVariables Then
            ' A token-resolved value such as 1.5 is read with a dot as the decimal separator,
            ' whatever the thread culture is. The culture is put back right after the conversion.
            ' If CDbl raises, the exit block restores it instead.
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo("en-US")
            dblDecrementBy = CDbl(strDecrementBy)
            System.Threading.Thread.CurrentThread.CurrentCulture = initialCulture
        Else
            dblDecrementBy = CDbl(strDecrementBy)
        End If

        'Get the field value.
        strFieldValue = mobjDataEng.FieldVal(strField, False).ToString

        ' An empty field counts as zero. Example: empty field, decrement 3, stores -3. A negative
        ' decrement raises the value: 10 with -2 stores 12.
        If strFieldValue.Trim() = String.Empty Then
            strFieldValue = "0"
        Else
            'Check if the field value is numeric.
            If Not IsNumeric(strFieldValue) Then
                ' If not, then return an error.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(),
                                                      "The field value is not numeric.", False)
                GoTo Error_GoTo_Exit
            End If
        End If

        ' The field value is parsed with the current thread culture. Unlike the variable case, no
        ' per-field culture is applied here.
        dblFieldValue = CDbl(strFieldValue) - dblDecrementBy

        'Set the field.
        mobjDataEng.SetFieldVal(strField, dblFieldValue, True, False)

        'Success!
        Execute_DecreaseField = True

Error_GoTo_Exit:
        ' The culture is restored on every path: success, validation failure and unexpected error.
        On Error Resume Next

        If initialCulture IsNot Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = initialCulture
        End If

        Exit Function

Error_GoTo:

        'Unexpected error
        mobjRunSettings.Error_Action.SetUnexpectedError(
            Err.Number, Err.Description,
            System.Reflection.MethodInfo.GetCurrentMethod)

        ' Leaving through the exit block restores the thread culture. The function returns False
        ' because the success assignment is never reached after an error.
        GoTo Error_GoTo_Exit

        Exit Function

    End Function

    '----------------------------------------------------------------------------------
    ' Method Name: Execute_DecreaseVariable
    '----------------------------------------------------------------------------------
    ' Description:
    '       Execute the DecreaseVariable action.
    ' Input parameters: 
    '       + objAction: The action to be executed.
    ' Output parameters: 
    '       True if success and False otherwise.

    ' -----------------------------------------------------------------
    '  Date   |            Description
    '-----------------------------------------------------------------
    ' 30/05/11| Creation.
    ' 04/06/11| story #10064: Check datatype. Perform decrement variable option
    '         | for only numeric datatype.Otherwise throw an error.
    ' 06/12/11| DsnSup#2749: Negative values into the decrement.
    '-----------------------------------------------------------------
    Public Function Execute_DecreaseVariable(ByRef objAction As FOXProject.CAction) As Boolean

        Dim strVariable As String = String.Empty
        Dim strDecrementBy As String = String.Empty
        Dim strVariableValue As String = String.Empty
        Dim dblVariableValue As Double = 0.0
        Dim dblDecrementBy As Double = 0.0
        Dim dblFinalVariableValue As Double = 0.0
        Dim initialCulture As System.Globalization.CultureInfo = Nothing
        Dim blnHasResolvedVariables As Boolean = False

        Dim objVariable As FOXCore.CVariable = Nothing

        On Error GoTo Error_GoTo

        'By default failure.
        Execute_DecreaseVariable = False

        'Store the current thread culture, because we will change it for getting the correct value.
        initialCulture = System.Threading.Thread.CurrentThread.CurrentCulture

        'Get the variable name.
        strVariable = CStr(objAction.ExtProp.Value("VARIABLE")).Trim
        strVariable = mobjEngine_Tokens.TranslateDownToLastToken(strVariable)

        'Validate variable name.
        If Left(strVariable, 2) = CStr(mobjConst.GetConst(FOXConstants.CConstants.genmConst.c_VariableName)) Then
            ' Drops the two-character prefix and the final character. Example: a 12-character
            ' string keeps the 9 characters in between.
            strVariable = Mid(strVariable, 3, Len(strVariable) - 3)
            strVariable = mobjCore.TranslateEntireString(strVariable).Trim()
            If Not mobjVariables.VariableExists(strVariable) Then
                'If the variable does not exist ...
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableNotFound, System.Reflection.MethodInfo.GetCurrentMethod, strVariable, False)
                GoTo Error_GoTo_Exit
            End If

        Else
            'Invalid Destination.
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(), "Invalid Destination.", False)
            ' The thread culture has not been changed yet at this point, so returning directly
            ' skips nothing. The result stays False.
            Exit Function
        End If

        'Get the value that will be used to decrement the variable.
        strDecrementBy = objAction.ExtProp.Value("DECREMENTBY")

        If strDecrementBy.Contains("[?") Then
            blnHasResolvedVariables = True
        End If

        strDecrementBy = mobjEngine_Tokens.TranslateEntireString(strDecrementBy, False, False)

        'Validate the decrement value.
        If Not IsNumeric(strDecrementBy) Then
            mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod(),
                                                  "The decrement value must be numeric.", False)
            GoTo Error_GoTo_Exit
        End If

        If blnHasResolvedVariables Then
            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo("en-US")
            dblDecrementBy = CDbl(strDecrementBy)
            System.Threading.Thread.CurrentThread.CurrentCulture = initialCulture
        Else
            dblDecrementBy = CDbl(strDecrementBy)
        End If

        'Get the variable value.
        objVariable = mobjVariables.VariableByName(strVariable)
        ' VariableExists was confirmed above, so the lookup is expected to find the variable.
        strVariableValue = objVariable.Value(True).ToString()

        ' An empty variable counts as zero. Example: empty value, decrement 3, stores -3. With -2,
        ' a value of 10 becomes 12.
        If strVariableValue.Trim() = String.Empty Then
            strVariableValue = "0"
        Else
            'Check if the variable value is numeric.
            If Not IsNumeric(strVariableValue) Then
                'if variable is Not numeric then error message is Shown.
                mobjRunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.aVariableError, System.Reflection.MethodInfo.GetCurrentMethod, "The variable value is not numeric.", False)
                GoTo Error_GoTo_Exit
            End If
        End If

        ' The stored value is parsed with the variable's own culture, not the thread's. Example:
        ' under a culture with a comma as decimal separator, a stored "2,5" reads as 2.5. The
        ' thread culture is restored right after, and the exit block restores it again if CDbl
        ' raises.
        If objVariable.Culture <> FOXEnum.genmLanguage.NOTDEFINED Then
            'If thread culture is specified, then the decimal separator is the same that the thread has.

            System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.GetCultureInfo(mobjLanguage.LanguageDefs(objVariable.Culture).CultureCode)
            dblVariableValue = CDbl(strVariableValue)

            System.Threading.Thread.CurrentThread.CurrentCulture = initialCulture
        Else

            dblVariableValue = CDbl(strVariableValue)
            'If Culture is Not defined, then current Thread is set according to the Language used.
        End If

        ' Example: value 10 with decrement 2.5 gives 7.5. With decrement -2.5 it gives 12.5.
        dblFinalVariableValue = dblVariableValue - dblDecrementBy

        'Set the variable.
        mobjVariables.SetVariableValue(strVariable, dblFinalVariableValue, True)

        'Success!
        Execute_DecreaseVariable = True

Error_GoTo_Exit:
        On Error Resume Next

        If initialCulture IsNot Nothing Then
            System.Threading.Thread.CurrentThread.CurrentCulture = initialCulture
        End If

        If objVariable IsNot Nothing Then objVariable = Nothing

        Exit Function

Error_GoTo:

        'Unexpected error
        mobjRunSettings.Error_Action.SetUnexpectedError(
            Err.Number, Err.Description,
            System.Reflection.MethodInfo.GetCurrentMethod)

        ' Leaving through the exit block restores the thread culture. The function returns False
        ' because the success assignment was skipped.
        GoTo Error_GoTo_Exit

        Exit Function

    End Function


#End Region 'Variable
#End Region 'ACTION

End Class
