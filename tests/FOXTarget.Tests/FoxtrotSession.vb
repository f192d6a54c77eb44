Imports FOXEnum
Imports FOXSession

''' <summary>
''' A session made as Foxtrot's frmMain.CreateSession makes it (the tests begin behind the licence
''' check, whose stand-ins refuse), whose target runs the actions; and short ways to write an
''' action's properties and to add and read a variable.
''' </summary>
Public Module modFoxtrotSession
    ''' <summary>Puts the stand-ins stubs/cmd (cmd.exe) and stubs/vbnc (the VB compiler) first on PATH.</summary>
    Sub New()
        ' Each folder is prepended in turn, so vbnc's folder ends up ahead of cmd's on PATH. Both
        ' folders lie four levels above the folder of the test binaries.
        For Each strName As String In {"cmd", "vbnc"}
            Dim strStubs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", strName))
            Environment.SetEnvironmentVariable("PATH", strStubs & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Next
    End Sub

    Public Function NewSession() As CSession
        Dim objLicActivationHelper As FOXClientLicense.CLicenseActivationHelper = Nothing
        Dim objSession As New CSession(objLicActivationHelper)
        ' The form becomes the session's main window. Reading its Handle for FTAppHandle makes
        ' Windows Forms create the window.
        Dim frmMain As New Form
        objSession.MainForm = frmMain
        objSession.BotRunState = New DraroRa.CBotRunState With {.BotRunState = genmBotRunState.Starting, .BotRunState_Detail = genmBotRunState_Detail.None}
        objSession.LanguageEngine = New FOXLanguage.CLanguage
        ' The starter gets a diagnostics object built with False, a theme and an image list. It
        ' then sets up paths, the session history record and the users for this session.
        Dim objStarter As New CSessionStarter(objSession, New FOXDiag.CDiag(False), New FOXThemes.CTheme, New ImageList)
        With objStarter
            .FTAppHandle = frmMain.Handle
            .BuildDef = New FOXCore.CBuildDef
            .AppExeName = "Foxtrot.exe"
            .BotMode = False
            .InitializePaths()
            .StartSessionHistoryRecord()
            .SetUsers()
        End With
        Return objSession
    End Function

    Public Function NewFolder() As String
        ' A GUID in the name gives each call its own empty folder.
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath, "foxtarget-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    Public Function NewAction(ParamArray arrNameValues() As Object) As FOXProject.CAction
        Dim objAction As New FOXProject.CAction
        ' Arguments are read as name, value pairs. With five items, pairs 0-1 and 2-3 are set and
        ' item 4 is ignored, because the loop stops at Length - 2. Values stay Object, so enums,
        ' numbers and booleans are handed to SetValue as given.
        For intCnt As Integer = 0 To arrNameValues.Length - 2 Step 2
            objAction.ExtProp.SetValue(CStr(arrNameValues(intCnt)), arrNameValues(intCnt + 1))
        Next
        Return objAction
    End Function

    Public Sub AddVariable(objSession As CSession, strName As String, Optional objValue As Object = "",
                           Optional venmType As genmVariableDataType = genmVariableDataType.enmText,
                           Optional venmCulture As genmLanguage = genmLanguage.EnglishUSA)
        ' By default the variable is empty text with English (USA) culture.
        objSession.Project.Variables.AddVariableByName(strName, venmType, venmCulture, objValue)
    End Sub

    Public Function Value(objSession As CSession, strName As String) As String
        ' CStr turns a boolean value into "True" or "False", the texts the tests compare.
        Return CStr(objSession.Project.Variables.RetrieveVariableValue(strName))
    End Function
End Module
