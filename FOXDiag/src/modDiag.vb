''' <summary>
''' Error and message reporting used by every part's error handlers. Each report is one line on
''' System.Diagnostics.Trace (under Mono, MONO_TRACE_LISTENER=Console.Error shows it); it never
''' throws, so the caller's Resume Next goes on.
''' </summary>
Public Module modDiag

    ''' <summary>
    ''' Passed where an indent level is expected, so it is 0.
    ''' </summary>
    Public Enum TracingOptions
        genmTraceAllItems = 0
    End Enum

    Public Sub MyPrintErr(ByVal objMethodBase As System.Reflection.MethodBase, ByVal lngErrNumber As Long, ByVal strErrDescription As String)
        Try
            Trace.WriteLine(GetMethodName(objMethodBase) & " -> ERROR " & lngErrNumber.ToString & ": " & strErrDescription)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub MyPrintMsg(ByVal objMethodBase As System.Reflection.MethodBase, ByVal strMessage As String)
        Try
            Trace.WriteLine(GetMethodName(objMethodBase) & " -> " & strMessage)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' "{Module}.(Procedure)", the names the trace lines carry.
    ''' </summary>
    Friend Function GetMethodName(ByVal objMethodBase As System.Reflection.MethodBase) As String
        If objMethodBase Is Nothing Then Return "{}.()"
        Return "{" & If(objMethodBase.DeclaringType Is Nothing, "", objMethodBase.DeclaringType.Name) & "}.(" & objMethodBase.Name & ")"
    End Function

End Module
