' Sets the run mode that later actions read, taking it from the action's SETMODEVALUE property,
' and returns whether it was stored. The value is cast straight to genmMode with no token
' translation or range check. Option Strict Off lets that conversion from the property object
' happen at run time. Entry and exit are traced with the current managed thread ID.
Option Strict Off
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXProject
Imports FOXEnum
Imports System.Reflection
Imports System.Threading

Partial Public Class CTarget_NoTarget

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SetMode action.
    ''' </summary>
    '''
    ''' <returns>TRUE/FALSE indicates the success of the routine</returns>
    ''' --------------------------------------------------------------------------------
    Public Function Execute_SetMode(ByRef objAction As CAction) As Boolean

        Dim intThreadID As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim enmMode As genmMode = genmMode.genmModeNA
        Dim strModeName As String = String.Empty

        On Error GoTo ErrorHandler

        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorNormal, intThreadID)

        enmMode = CType(objAction.ExtProp.Value("SETMODEVALUE"), genmMode)

        ' The result becomes True only after the mode is assigned. A failing conversion goes to
        ' ErrorHandler, which resumes at Function_Exit and returns False.
        Execute_SetMode = False
        mobjRunSettings.Mode = enmMode
        Execute_SetMode = True

Function_Exit:
        On Error Resume Next
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0, genmTraceLineColor.genmTraceLineColorNormal, intThreadID)
        Exit Function

ErrorHandler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc, 0, genmTraceLineColor.genmTraceLineColorError, -1)
        MyPrintErr(MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Function_Exit
    End Function

End Class
