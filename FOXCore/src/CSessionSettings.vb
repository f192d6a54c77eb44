Imports FOXEnum

''' <summary>
''' What a session knows about itself: the program's name, path and version, its operating mode,
''' demo mode, the window handle, and the hub that controls it.
''' </summary>
Public Class CSessionSettings
    Private mobjDiag As FOXDiag.CDiag
    Private mobjCore As CCore
    ''' <summary>
    ''' Created with the instance, so DLLChecker returns an object until a caller assigns another
    ''' value.
    ''' </summary>
    Private mobjDLLChecker As New CDLLChecker
    Private menmOpMode As genmOpMode
    ''' <summary>
    ''' IntPtr.Zero means no window handle has been handed in yet; the setter stores any value
    ''' without checking it.
    ''' </summary>
    Private mptrFTAppHandle As IntPtr = IntPtr.Zero
    Private mblnDemoMode As Boolean
    Private mblnSilentMode As Boolean
    Private mblnBotMode As Boolean
    Private mblnControlledByHub As Boolean
    Private mblnTargeting As Boolean
    Private mblnMouseSequenceTargeting As Boolean
    Private mblnEditingMouseSequence As Boolean
    Private mblnExeVersionPreRelease As Boolean
    ''' <summary>
    ''' The strings start as empty text rather than Nothing, so readers can compare with "" before
    ''' anything is set; a caller may still assign Nothing through a setter.
    ''' </summary>
    Private mstrProductName As String = ""
    Private mstrProductKey As String = ""
    Private mstrAppExeName As String = ""
    Private mstrExePath As String = ""
    Private mstrFoxtrotVersion As String = ""
    Private mstrLicensePath As String = ""
    Private mstrHubMachineName As String = ""
    Private mintExeVersionMajor As Integer
    Private mintExeVersionMinor As Integer
    Private mintExeVersionBuild As Integer
    Private mintExeVersionRevision As Integer
    Private mintSessionHistoryID As Integer

    ''' <summary>
    ''' Raised only by the OpMode setter, and only when the mode actually changes.
    ''' </summary>
    Public Event OpModeChanged()
    Public Event RequestMainFormStateChangeEvent(ByVal venmNewState As System.Windows.Forms.FormWindowState)
    ''' <summary>
    ''' blnIsDomainAllowed is ByRef, so a handler gives its verdict by writing into that argument;
    ''' the code raising the event reads the verdict back after handlers run.
    ''' </summary>
    Public Event IsDomainAllowedEvent(ByVal strURL As String, ByVal blnWebsiteJustDeclared As Boolean, ByVal blnIsEmbeddedBrowser As Boolean, ByRef blnIsDomainAllowed As Boolean)
    Public Event HandleBusyOleServerEvent(ByVal blnHandle As Boolean, ByVal intRetryTimeMilliseconds As Integer)

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property Core As CCore
        Get
            Return mobjCore
        End Get
        Set(ByVal value As CCore)
            mobjCore = value
        End Set
    End Property

    Public Property DLLChecker As CDLLChecker
        Get
            Return mobjDLLChecker
        End Get
        Set(ByVal value As CDLLChecker)
            mobjDLLChecker = value
        End Set
    End Property

    Public Property OpMode As genmOpMode
        Get
            Return menmOpMode
        End Get
        Set(ByVal value As genmOpMode)
            ' Compared before assigning, so setting the mode it already has raises nothing.
            ' Because the event is raised after the assignment, a handler that reads OpMode sees
            ' the new mode.
            Dim blnChanged As Boolean = (value <> menmOpMode)
            menmOpMode = value
            If blnChanged Then RaiseEvent OpModeChanged()
        End Set
    End Property

    Public Property FTAppHandle As IntPtr
        Get
            Return mptrFTAppHandle
        End Get
        Set(ByVal value As IntPtr)
            mptrFTAppHandle = value
        End Set
    End Property

    Public Property DemoMode As Boolean
        Get
            Return mblnDemoMode
        End Get
        Set(ByVal value As Boolean)
            mblnDemoMode = value
        End Set
    End Property

    Public Property SilentMode As Boolean
        Get
            Return mblnSilentMode
        End Get
        Set(ByVal value As Boolean)
            mblnSilentMode = value
        End Set
    End Property

    Public Property BotMode As Boolean
        Get
            Return mblnBotMode
        End Get
        Set(ByVal value As Boolean)
            mblnBotMode = value
        End Set
    End Property

    Public Property ControlledByHub As Boolean
        Get
            Return mblnControlledByHub
        End Get
        Set(ByVal value As Boolean)
            mblnControlledByHub = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of ControlledByHub; setting one never changes the other.
    ''' </summary>
    Public Property HubMachineName As String
        Get
            Return mstrHubMachineName
        End Get
        Set(ByVal value As String)
            mstrHubMachineName = value
        End Set
    End Property

    Public Property Targeting As Boolean
        Get
            Return mblnTargeting
        End Get
        Set(ByVal value As Boolean)
            mblnTargeting = value
        End Set
    End Property

    Public Property MouseSequenceTargeting As Boolean
        Get
            Return mblnMouseSequenceTargeting
        End Get
        Set(ByVal value As Boolean)
            mblnMouseSequenceTargeting = value
        End Set
    End Property

    Public Property EditingMouseSequence As Boolean
        Get
            Return mblnEditingMouseSequence
        End Get
        Set(ByVal value As Boolean)
            mblnEditingMouseSequence = value
        End Set
    End Property

    Public Property ProductName As String
        Get
            Return mstrProductName
        End Get
        Set(ByVal value As String)
            mstrProductName = value
        End Set
    End Property

    Public Property ProductKey As String
        Get
            Return mstrProductKey
        End Get
        Set(ByVal value As String)
            mstrProductKey = value
        End Set
    End Property

    Public Property AppExeName As String
        Get
            Return mstrAppExeName
        End Get
        Set(ByVal value As String)
            mstrAppExeName = value
        End Set
    End Property

    Public Property ExePath As String
        Get
            Return mstrExePath
        End Get
        Set(ByVal value As String)
            mstrExePath = value
        End Set
    End Property

    Public Property FoxtrotVersion As String
        Get
            Return mstrFoxtrotVersion
        End Get
        Set(ByVal value As String)
            mstrFoxtrotVersion = value
        End Set
    End Property

    Public Property LicensePath As String
        Get
            Return mstrLicensePath
        End Get
        Set(ByVal value As String)
            mstrLicensePath = value
        End Set
    End Property

    Public Property ExeVersionMajor As Integer
        Get
            Return mintExeVersionMajor
        End Get
        Set(ByVal value As Integer)
            mintExeVersionMajor = value
        End Set
    End Property

    Public Property ExeVersionMinor As Integer
        Get
            Return mintExeVersionMinor
        End Get
        Set(ByVal value As Integer)
            mintExeVersionMinor = value
        End Set
    End Property

    Public Property ExeVersionBuild As Integer
        Get
            Return mintExeVersionBuild
        End Get
        Set(ByVal value As Integer)
            mintExeVersionBuild = value
        End Set
    End Property

    Public Property ExeVersionRevision As Integer
        Get
            Return mintExeVersionRevision
        End Get
        Set(ByVal value As Integer)
            mintExeVersionRevision = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from the four numeric parts; GetExeVersionAsString does not include it.
    ''' </summary>
    Public Property ExeVersionPreRelease As Boolean
        Get
            Return mblnExeVersionPreRelease
        End Get
        Set(ByVal value As Boolean)
            mblnExeVersionPreRelease = value
        End Set
    End Property

    Public Property SessionHistoryID As Integer
        Get
            Return mintSessionHistoryID
        End Get
        Set(ByVal value As Integer)
            mintSessionHistoryID = value
        End Set
    End Property

    ''' <summary>
    ''' The installed browser's major version, 0 when there is none.
    ''' </summary>
    Public ReadOnly Property IEVersion As Integer
        Get
            ' Worked out on every read with a new CGeneric_Environment. Val reads only the leading
            ' number of the returned text, so "11.0.9600" gives 11, and empty or non-numeric text
            ' gives 0.
            Return CInt(Val(New CGeneric_Environment().GetIEVersion(False)))
        End Get
    End Property

    ''' <summary>
    ''' Major.Minor.Build.Revision, as a bot reports its version to the hub.
    ''' </summary>
    Public Function GetExeVersionAsString() As String
        Return CStr(mintExeVersionMajor) & "." & CStr(mintExeVersionMinor) & "." & CStr(mintExeVersionBuild) & "." & CStr(mintExeVersionRevision)
    End Function
End Class
