' Assigns a token-translated value to an existing project variable named by the action's
' destination property, and returns True on success.
Option Explicit On
Option Strict On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports FOXConstants
Imports System.Reflection

Partial Public Class CTarget_NoTarget

    Public Function Execute_SetVariable(ByRef objAction As CAction) As Boolean
        On Error GoTo ErrorHandler

        Execute_SetVariable = False

        Dim strDestination As String = CStr(objAction.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.genmConstSetVariableDestination))))
        Dim strValue As String

        strDestination = mobjEngine_Tokens.TranslateDownToLastToken(strDestination)

        ' The destination must start with the two-character prefix from the comp constant. Mid
        ' then drops those two characters and the final one; for example, a 10-character string
        ' keeps characters 3 to 9. The inner name is then translated and trimmed.
        If Left(strDestination, 2) <> CStr(mobjConst.GetConst(CConstants.genm.genmConstComp)) Then
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "Invalid Destination.", False)
            Exit Function
        Else
            strDestination = Mid(strDestination, 3, Len(strDestination) - 3)
            strDestination = mobjCore.TranslateEntireString(strDestination).Trim
            ' An unknown name is reported as object-not-found, with the name as the message. This
            ' case and a bad prefix both return False.
            If mobjVariables.VariableExists(strDestination) = False Then
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeObjectNotFound, MethodBase.GetCurrentMethod, strDestination, False)
                GoTo Function_Exit
            End If
        End If

        strValue = CStr(objAction.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.genmConstSetVariableValue))))
        strValue = mobjEngine_Tokens.TranslateEntireString(strValue, False, False)

        mobjVariables.SetVariableValue(strDestination, strValue, True)

        Execute_SetVariable = True

Function_Exit:
        On Error Resume Next
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' Runtime errors are recorded as unexpected action errors, and the function returns False.
        mobjRunSettings.Error_Action.SetUnexpectedError(lngErrNum, strErrDesc, MethodBase.GetCurrentMethod)
        GoTo Function_Exit
    End Function

End Class
