' Validates a speed value from the action and raises ChangeSpeed with it, capped by the edition's
' encoder speed limit. The value is trimmed, upper-cased and token-translated. It is accepted if
' it is a whole number from 1 to 12 or begins with F, which maps to the top speed of 12. Invalid
' input records a client error and returns False without raising the event.
Option Strict On
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports FOXConstants
Imports FOXTokens
Imports System.Reflection

Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' SET SPEED
    ''' </summary>
    '''
    ''' <returns>TRUE/FALSE indicates the success of the routine</returns>
    ''' --------------------------------------------------------------------------------
    Public Function Execute_SetSpeed(ByRef objAction As CAction) As Boolean

        Dim strSpeed As String = String.Empty
        Dim intSpeed As Integer = 0

        On Error GoTo ErrorHandler

        Execute_SetSpeed = False
        Dim intType As Integer = 0

        With objAction.ExtProp
            If .PropertyExists("SETSPEEDMETHOD") Then
                intType = CType(.Value("SETSPEEDMETHOD"), Integer)
            End If
        End With

        ' Upper-casing happens before translation, so token text is upper-cased too, and the
        ' translated result is not trimmed again.
        strSpeed = Trim(UCase(CStr(objAction.ExtProp.Value(CStr(mobjConst.GetConst(CConstants.genm.genmConstActionValue))))))

        'INITIALIZE/TRANSLATE
        strSpeed = mobjEngine_Tokens.TranslateEntireString(strSpeed, False, False)

        'EVALUATE NUMBER VS "F"
        Dim strSpeedValue As String = String.Empty
        ' Every "F" is removed before validating. "F5" checks as 5 and passes, while "F" alone
        ' leaves nothing and is accepted as 12.
        strSpeedValue = CStr(strSpeed.ToUpper.Replace("F", ""))
        If strSpeedValue <> "" Then
            If IsNumeric(strSpeedValue) = False Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The speed field " & Chr(34) & strSpeed & Chr(34) & " is not numeric", 0, genmTraceLineColor.genmTraceLineColorError, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The speed field " & Chr(34) & strSpeed & Chr(34) & " is not numeric.", False)
                GoTo Function_Exit
            ElseIf (CInt(strSpeedValue) < 1) OrElse (CInt(strSpeedValue) > 12) Then
                If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The speed value " & Chr(34) & strSpeed & Chr(34) & " is not valid", 0, genmTraceLineColor.genmTraceLineColorError, -1)
                mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The speed value " & Chr(34) & strSpeed & Chr(34) & " is not valid.", False)
                GoTo Function_Exit
            End If
        ElseIf Not strSpeed.StartsWith("F") Then
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, 0, "The speed field is empty", 0, genmTraceLineColor.genmTraceLineColorError, -1)
            mobjRunSettings.Error_Action.SetError(genmActionErrorType.genmActionErrorTypeClient, MethodBase.GetCurrentMethod, "The speed field is empty.", False)
            GoTo Function_Exit
        End If
        strSpeedValue = Nothing

        'GET SPEED VALUE TO SET
        If strSpeed.StartsWith("F") Then
            intSpeed = 12
        ElseIf IsNumeric(strSpeed) = False Then
            intSpeed = 1
        ElseIf IsNumeric(strSpeed) Then
            intSpeed = CInt(strSpeed)
        End If

        ' The event receives strSpeed, not intSpeed. With a limit of 8, "10" and "F" both become
        ' "8", while "5F" (internally 1) is passed unchanged as "5F".
        If intSpeed > CInt(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.genmFtIDLimitEncoderSpeed).Value) Then
            strSpeed = CStr(CInt(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(genmFeatureID.genmFtIDLimitEncoderSpeed).Value))
        End If

        RaiseEvent ChangeSpeed(strSpeed)
        Execute_SetSpeed = True

Function_Exit:
        On Error Resume Next

        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        ' After tracing and printing the error, Resume Next continues with the statement after the
        ' one that failed.
        Resume Next
    End Function

End Class
