''' <summary>
''' Runs VBScript for the actions (script code, script files, equations) through the script
''' control, and tells the run what it is doing through UpdateExecutionStatusEvent.
''' </summary>
Public Class CEngine_ScriptControl
    Implements IDisposable

    Public Event UpdateExecutionStatusEvent(ByVal strStatus As String)

    Private mobjScriptControl As New MSScriptControl.ScriptControl
    Private mblnRespondToVBScriptErrors As Boolean = True
    Private mobjVariables As CVariables
    Private mobjRunSettings As CRunSettings

    Public Property Language As String
        Get
            Return mobjScriptControl.Language
        End Get
        Set(ByVal value As String)
            mobjScriptControl.Language = value
        End Set
    End Property

    ''' <summary>
    ''' When False a script error only makes the call return False, with no status line about it.
    ''' </summary>
    Public Property RespondToVBScriptErrors As Boolean
        Get
            Return mblnRespondToVBScriptErrors
        End Get
        Set(ByVal value As Boolean)
            mblnRespondToVBScriptErrors = value
        End Set
    End Property

    Public Property Variables As CVariables
        Get
            Return mobjVariables
        End Get
        Set(ByVal value As CVariables)
            mobjVariables = value
        End Set
    End Property

    Public Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set(ByVal value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the script code; False with the script's error in strErrDescription.
    ''' </summary>
    Public Function Execute(ByVal strCode As String, ByRef strErrDescription As String) As Boolean
        strErrDescription = ""
        Try
            RaiseEvent UpdateExecutionStatusEvent("Running VBScript...")
            mobjScriptControl.Reset()
            mobjScriptControl.AddCode(strCode)
            Return True
        Catch ex As Exception
            strErrDescription = ScriptError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the script file strFile; False when it can't be read or the script fails.
    ''' </summary>
    Public Function RunVBScriptFile(ByVal strFile As String, ByRef strErrDescription As String) As Boolean
        Dim strCode As String
        Try
            strCode = IO.File.ReadAllText(strFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Catch ex As Exception
            strErrDescription = "The script file could not be read: " & strFile & " (" & ex.Message & ")"
            Return False
        End Try
        Return Execute(strCode, strErrDescription)
    End Function

    ''' <summary>
    ''' The value of the expression in varResult; False (varResult Nothing) on a script error.
    ''' </summary>
    Public Function Evaluate(ByVal strExpression As String, ByRef varResult As Object) As Boolean
        varResult = Nothing
        Try
            varResult = mobjScriptControl.Eval(strExpression)
            Return True
        Catch ex As Exception
            ScriptError(ex)
            Return False
        End Try
    End Function

    Private Function ScriptError(ByVal ex As Exception) As String
        Dim strError As String = "VBScript error"
        If TypeOf ex Is MSScriptControl.ScriptException Then strError &= " " & CType(ex, MSScriptControl.ScriptException).Number
        strError &= ": " & ex.Message
        If mblnRespondToVBScriptErrors Then RaiseEvent UpdateExecutionStatusEvent(strError)
        Return strError
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjScriptControl = Nothing
        GC.SuppressFinalize(Me)
    End Sub
End Class
