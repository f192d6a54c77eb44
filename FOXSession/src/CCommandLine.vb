Imports FOXClientLicense
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject

''' <summary>
''' The session's command-line channel: holds what a command needs (run stack, run settings,
''' project, database) and tells the session through its events to open or run the project, change
''' the run mode, end the session, or show a message.
''' </summary>
Public Class CCommandLine
    Implements IDisposable

    Public Event CommandEvent(ByVal strCommand As String)
    Public Event FTError(ByRef strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Public Event FTNotify(ByRef strMsg As String)
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult)
    Public Event TerminateSession(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean)
    Public Event UpdateRunMode()
    Public Event RunScriptProject(ByVal blnShowFinishedMessage As Boolean, ByVal blnAutoSave As Boolean)
    Public Event OpenProjectLocation(ByVal strProjectLocation As String)

    Private mobjDiag As CDiag
    Private mobjLanguage As CLanguage
    Private mobjLicActivationHelper As CLicenseActivationHelper
    Private mobjSessionSettings As CSessionSettings
    Private mobjRunStack As CStack
    Private mobjRunSettings As CRunSettings
    Private mobjProject As CProject
    Private mobjDataEng As CEngine_Database

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property LanguageEngine As CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(value As CLanguage)
            mobjLanguage = value
        End Set
    End Property

    Public Property LicenseActivationHelper As CLicenseActivationHelper
        Get
            Return mobjLicActivationHelper
        End Get
        Set(value As CLicenseActivationHelper)
            mobjLicActivationHelper = value
        End Set
    End Property

    Public Property SessionSettings As CSessionSettings
        Get
            Return mobjSessionSettings
        End Get
        Set(value As CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property

    Public Property RunStack As CStack
        Get
            Return mobjRunStack
        End Get
        Set(value As CStack)
            mobjRunStack = value
        End Set
    End Property

    Public Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set(value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public Property Project As CProject
        Get
            Return mobjProject
        End Get
        Set(value As CProject)
            mobjProject = value
        End Set
    End Property

    Public Property DataEng As CEngine_Database
        Get
            Return mobjDataEng
        End Get
        Set(value As CEngine_Database)
            mobjDataEng = value
        End Set
    End Property

    ''' <summary>
    ''' Carries out the program's command line, switch by switch in its order. A switch is a
    ''' genmCommandLineType name (/Open="file", /Run, /Exit, ...); a bare file is /Open. Each switch
    ''' is announced by CommandEvent first; /Open opens the project, /Run runs it, /RunMode and
    ''' /RunSpeed update the run mode and /Exit ends the session through the session's handlers, the
    ''' others are left to CommandEvent's handler.
    ''' Other arguments (the program's own, as /PORT=n) are passed over.
    ''' </summary>
    Public Sub ProcessCommandLine(ByVal strCommandLine As String)
        For Each objMatch As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(If(strCommandLine, ""), "(?:""[^""]*""|[^\s""])+")
            Dim strArg As String = objMatch.Value
            Dim strName As String = "Open", strValue As String = strArg
            Dim venmCommand As genmCommandLineType
            If strArg.StartsWith("/") Then
                strName = strArg.Substring(1).Split("="c)(0)
                strValue = If(strArg.Contains("="), strArg.Substring(strArg.IndexOf("="c) + 1), "")
            End If
            If Not [Enum].TryParse("enm" & strName, True, venmCommand) Then Continue For
            RaiseEvent CommandEvent(strArg)
            Select Case venmCommand
                Case genmCommandLineType.enmOpen
                    RaiseEvent OpenProjectLocation(strValue.Trim(""""c))
                Case genmCommandLineType.enmRun
                    RaiseEvent RunScriptProject(False, False)
                Case genmCommandLineType.enmExit
                    RaiseEvent TerminateSession(False, False)
                Case genmCommandLineType.enmRunMode, genmCommandLineType.enmRunSpeed
                    RaiseEvent UpdateRunMode()
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjRunStack = Nothing
        mobjRunSettings = Nothing
        mobjProject = Nothing
        mobjDataEng = Nothing
        mobjDiag = Nothing
    End Sub
End Class
