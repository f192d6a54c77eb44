Imports FOXTarget

''' <summary>
''' Creates a CTarget and wires it as CSession does: project, variables, lists, run settings,
''' token engine, core (whose translation requests the token engine answers).
''' </summary>
Public Class CSessionLike
    Public ReadOnly Target As New CTarget
    Public ReadOnly Project As New FOXProject.CProject
    Public ReadOnly Variables As FOXCore.CVariables
    Public ReadOnly RunSettings As FOXCore.CRunSettings
    Public ReadOnly Tokens As New FOXTokens.CEngine_Tokens
    Public ReadOnly Core As New FOXCore.CCore
    Public ReadOnly DataEng As New FOXCore.CEngine_Database
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "foxtarget-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
        Variables = Project.Variables
        RunSettings = Project.RunSettings
        RunSettings.RunState = FOXEnum.genmRunState.Running
        Dim objSessionSettings As New FOXCore.CSessionSettings
        DataEng.RunSettings = RunSettings
        DataEng.SessionSettings = objSessionSettings
        AddHandler Core.TranslateEntireStringEvent, Sub(strIn As String, ByRef strOut As String) strOut = Tokens.TranslateEntireString(strIn, , False)
        With Tokens
            .Engine_ScriptControl = New FOXCore.CEngine_ScriptControl
            .Variables = Variables
            .Engine_Database = DataEng
            .LookupLists = Project.LookupLists
            .Project = Project
            .RunSettings = RunSettings
            .Core = Core
        End With
        With Target
            .DataEng = DataEng
            .Credentials = Project.Credentials
            .Variables = Variables
            .Lists = Project.LookupLists
            .RunSettings = RunSettings
            .Project = Project
            .ActionDefs = New FOXProject.CActionDefs
            .Abort = New FOXCore.CAbort
            .Engine_Tokens = Tokens
            .Core = Core
            .FTWin32Helper = New FOXWin32.CWin32Helper
            .SessionSettings = objSessionSettings
            .LanguageEngine = New FOXLanguage.CLanguage
        End With
        Target.Target_None.Globals = New FOXCore.CGlobals
        Target.Target_None.Engine_ScriptControl = Tokens.Engine_ScriptControl
    End Sub

    ''' <summary>Puts the stand-ins stubs/cmd (cmd.exe) and stubs/vbnc (the VB compiler) first on PATH.</summary>
    Shared Sub New()
        For Each strName As String In {"cmd", "vbnc"}
            Dim strStubs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", strName))
            Environment.SetEnvironmentVariable("PATH", strStubs & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Next
    End Sub

    Public Function NewAction(ParamArray arrNameValues() As Object) As FOXProject.CAction
        Dim objAction As New FOXProject.CAction
        For intCnt As Integer = 0 To arrNameValues.Length - 2 Step 2
            objAction.ExtProp.SetValue(CStr(arrNameValues(intCnt)), arrNameValues(intCnt + 1))
        Next
        Return objAction
    End Function

    Public Sub AddVariable(strName As String, Optional objValue As Object = "",
                           Optional venmType As FOXEnum.genmVariableDataType = FOXEnum.genmVariableDataType.enmText,
                           Optional venmCulture As FOXEnum.genmLanguage = FOXEnum.genmLanguage.EnglishUSA)
        Variables.AddVariableByName(strName, venmType, venmCulture, objValue)
    End Sub

    Public Function Value(strName As String) As String
        Return CStr(Variables.RetrieveVariableValue(strName))
    End Function
End Class
