Imports FOXEnum

''' <summary>
''' This workstation's folders, read from the session control file (FTSessionControl.cfg: PATHS
''' UsersPath, MessageLogPath, ManagerPath; SessionMgr GlobalPath, Server), and its client
''' settings, read from the site options (UseMsgLog, UseOfficeforExcel, UseAccessDSN, AccessDSN).
''' </summary>
Public Class CWorkstation
    Private mobjFTWin32 As New FOXWin32.CWin32Helper
    ''' <summary>
    ''' Set this before ReadWorkstationCFGPaths; while it is empty, every folder comes out as the
    ''' default path.
    ''' </summary>
    Private mstrFTSessionControlPath As String = ""
    Private mstrUserCfgPath As String = ""
    Private mstrMsgLogPath As String = ""
    Private mstrManagerConfigPath As String = ""
    Private mstrGlobalSettingsPath As String = ""
    ''' <summary>
    ''' ReadWorkstationCFGPaths overwrites this value with the SessionMgr Server entry or the
    ''' default.
    ''' </summary>
    Private mstrLicenseSvrPath As String = ""
    Private menmLicenseType As genmLicenseType = genmLicenseType.licBASIC
    ''' <summary>
    ''' The message log is on until ReadWorkstationSettings reads the options; the other two flags
    ''' start off.
    ''' </summary>
    Private mblnUseMsgLog As Boolean = True
    Private mblnUseOfficeforExcel As Boolean
    Private mblnUseAccessDSN As Boolean
    Private mstrAccessDSN As String = ""

    Public Property FTSessionControlPath As String
        Get
            Return mstrFTSessionControlPath
        End Get
        Set(ByVal value As String)
            mstrFTSessionControlPath = value
        End Set
    End Property

    Public ReadOnly Property UserCfgPath As String
        Get
            Return mstrUserCfgPath
        End Get
    End Property

    Public ReadOnly Property MsgLogPath As String
        Get
            Return mstrMsgLogPath
        End Get
    End Property

    Public ReadOnly Property ManagerConfigPath As String
        Get
            Return mstrManagerConfigPath
        End Get
    End Property

    Public ReadOnly Property GlobalSettingsPath As String
        Get
            Return mstrGlobalSettingsPath
        End Get
    End Property

    Public Property LicenseSvrPath As String
        Get
            Return mstrLicenseSvrPath
        End Get
        Set(ByVal value As String)
            mstrLicenseSvrPath = value
        End Set
    End Property

    ''' <summary>
    ''' The kind of licence this workstation runs under; the basic kind until the licence says
    ''' otherwise.
    ''' </summary>
    Public Property LicenseType As genmLicenseType
        Get
            Return menmLicenseType
        End Get
        Set(ByVal value As genmLicenseType)
            menmLicenseType = value
        End Set
    End Property

    Public ReadOnly Property UseMsgLog As Boolean
        Get
            Return mblnUseMsgLog
        End Get
    End Property

    Public ReadOnly Property UseOfficeforExcel As Boolean
        Get
            Return mblnUseOfficeforExcel
        End Get
    End Property

    Public ReadOnly Property UseAccessDSN As Boolean
        Get
            Return mblnUseAccessDSN
        End Get
    End Property

    Public ReadOnly Property AccessDSN As String
        Get
            Return mstrAccessDSN
        End Get
    End Property

    ''' <summary>
    ''' Reads the folders from the session control file; a folder it does not name is
    ''' strDefaultPath.
    ''' </summary>
    Public Sub ReadWorkstationCFGPaths(ByVal blnSingleSeat As Boolean, ByVal strDefaultPath As String)
        ' Each key falls back on its own, so a file that names only UsersPath still gives the
        ' default for the other four.
        mstrUserCfgPath = ReadPath("PATHS", "UsersPath", strDefaultPath)
        mstrMsgLogPath = ReadPath("PATHS", "MessageLogPath", strDefaultPath)
        mstrManagerConfigPath = ReadPath("PATHS", "ManagerPath", strDefaultPath)
        mstrGlobalSettingsPath = ReadPath("SessionMgr", "GlobalPath", strDefaultPath)
        mstrLicenseSvrPath = ReadPath("SessionMgr", "Server", strDefaultPath)
    End Sub

    Public Sub ReadWorkstationSettings(ByVal objGlobals As CGlobals)
        ' With no globals, the current settings are left as they are.
        If objGlobals Is Nothing Then Exit Sub
        ' Val turns the option text into a number, and any nonzero number means on: "1" or "2"
        ' turn it on, while "0" or non-numeric text such as "yes" give 0 and turn it off.
        mblnUseMsgLog = (Val(objGlobals.OptionValue("UseMsgLog", "1")) <> 0)
        mblnUseOfficeforExcel = (Val(objGlobals.OptionValue("UseOfficeforExcel", "0")) <> 0)
        mblnUseAccessDSN = (Val(objGlobals.OptionValue("UseAccessDSN", "0")) <> 0)
        mstrAccessDSN = objGlobals.OptionValue("AccessDSN", "")
    End Sub

    Private Function ReadPath(ByVal strSection As String, ByVal strKey As String, ByVal strDefaultPath As String) As String
        Dim strValue As String = ""
        ' The file is read only when its path is known; the empty third argument is the value
        ' asked for when the key is absent.
        If mstrFTSessionControlPath <> "" Then strValue = mobjFTWin32.GetPrivateProfileString(strSection, strKey, "", mstrFTSessionControlPath)
        ' Blank or whitespace-only text counts as missing. A non-blank value is returned as read,
        ' without trimming.
        If Trim(strValue) = "" Then strValue = strDefaultPath
        Return strValue
    End Function
End Class
