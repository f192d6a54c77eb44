' Holds the engines, settings and helpers a run needs so the rest of the partial class can use
' them, and declares the events it raises to its host. The host supplies most references through
' properties, many of them write-only, before they are used. The constructor builds only a few
' helpers itself: constants, sound, a Win32 API helper, an AES encryption engine and an API
' object, plus a fixed message. Setting Diag also hands the diagnostics object to that API object,
' so both share one instance. LookupLists reads through the project, so Project must be set first.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports FOXCore
Imports FOXEnum
Imports FOXProject
Imports FOXTokens
Imports FOXWin32
Imports System.ServiceProcess
Imports FOXWin32API

Partial Public Class CTarget_NoTarget
    Implements IDisposable

    'String constants 

    'Core Modules
    Private mobjConst As FOXConstants.CConstants
    ''' <summary>
    ''' Stays Nothing until the host assigns it through the Variables property.
    ''' </summary>
    Private mobjVariables As FOXCore.CVariables

    'Script control 
    Private WithEvents mobjScriptEngine As FOXCore.CEngine_ScriptControl

    ''' <summary>
    ''' Supplied by the host through FTWin32Helper, unlike mobjFTWin32API below, which the
    ''' constructor creates.
    ''' </summary>
    Private mobjWin32Helper As CWin32Helper
    Private mobjFTWin32API As CWin32APIHelper
    Private mobjEngine_Tokens As CEngine_Tokens
    Private mobjSound As CSound
    Private mobjRunSettings As CRunSettings
    Private mobjAbort As CAbort
    Private mobjFileTemplates As CFileTemplates
    Private mobjCore As CCore
    Private mobjProject As CProject
    Private mobjActionDefs As CActionDefs
    Private mobjRunStack As CStack
    Private mobjGlobals As CGlobals
    Private mobjDataImport As CDataImport
    Private mobjUser As CUser
    Private mobjLicActivationHelper As FOXClientLicense.CLicenseActivationHelper 'JIRA-3105
    Private mobjLanguage As FOXLanguage.CLanguage 'MVP_Language
    Private mobjLookupList As FOXCore.CLookupList = Nothing 'MVP_LookupList

    'SAL-663
    Private mobjEngine_Encryption As FOXEncryption.CAESEncryption = Nothing
    ''' <summary>
    ''' Created in the constructor and given the diagnostics object each time Diag is assigned.
    ''' </summary>
    Private mobjNWCAPI As IxsaZo.CNWCAPI = Nothing

    ''' <summary>
    ''' Built once in the constructor from the product name constant; stays Nothing if an earlier
    ''' step there throws.
    ''' </summary>
    Private mstrCOMPUTHINK_CONTENTVERSE_ERROR As String 'FP-1463

    'JIRA-3223
    Private Const mstrValrelixKey As String = "SOFTWARE\ValreLix\Foxtrot"

    'SAL-1508
    Private mblnCancelLoad As Boolean = False

    'FP-349
    Private mvenmPingResult As genmPingResult = genmPingResult.Unknown
    ''' <summary>
    ''' Starts empty, paired with mvenmPingResult starting at Unknown, so nothing reads as a failed
    ''' ping before one runs.
    ''' </summary>
    Private mstrPingErrMsg As String = String.Empty

    ' SAL-2104 New overallProgress form 
    Private WithEvents mobjBox As CBox = Nothing
    Private mobjStringBuilder As System.Text.StringBuilder = Nothing ' NP-2473

    Private mblnDisposedValue As Boolean ' To detect redundant calls

#Region "Events"

    ''' <summary>
    ''' Raised toward the host; a handler runs only if the host has subscribed to the event.
    ''' </summary>
    Public Event FTQuery As FTQueryEventHandler
    Public Event WinLog As WinLogEventHandler
    Public Event WinLogSimpleEntry As WinLogSimpleEntryEventHandler
    Public Event SendDDECommand As SendDDECommandEventHandler ' FP-1315
    Public Event ChangeSpeed As ChangeSpeedEventHandler 'DE9756
    Public Event ShowPrompt As ShowPromptEventHandler 'DE14783

    'FT-882 set credentials for screen record of executed action
    Public Event ShowPromptCredential As ShowPromptCredentialEventHandler 'SAL-1457 'NP-14998

    'SAL-1942
    'JIRA-2793
    Public Event WaitForBrowsersAfterLaunchEvent As WaitForBrowsersAfterLaunchEventEventHandler


    Public Event DisplayReport As DisplayReportEventHandler 'NP-2473
    Public Event TerminateSession As TerminateSessionEventHandler
    Public Event UpdateRecordsReady As UpdateRecordsReadyEventHandler 'NP-2004
    Public Event RequestDisplayMsgBox As RequestDisplayMsgBoxEventHandler 'NP-892   'NP-4691 added icon to highlight
    Public Event BringTinyFormToFront As BringTinyFormToFrontEventHandler 'NP-2473

#End Region

#Region "Properties"
    ''' <summary>
    ''' Because mobjBox is declared WithEvents, assigning a new box here attaches this class's
    ''' handlers to it and detaches them from the previous one.
    ''' </summary>
    Public Property Box() As CBox
        Get
            Return mobjBox
        End Get
        Set(ByVal value As CBox)
            mobjBox = value
        End Set
    End Property

    ''' <summary>
    ''' The setter forwards the value so this class and the API object log to the same diagnostics
    ''' instance.
    ''' </summary>
    Public Property Diag() As FOXDiag.CDiag
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value

            ' The constructor swallows exceptions, so mobjNWCAPI can still be Nothing if
            ' construction failed before it was created; the check avoids a NullReferenceException
            ' here.
            If Not mobjNWCAPI Is Nothing Then
                mobjNWCAPI.Diag = value
            End If
        End Set
        Get
            Return mobjDiag
        End Get
    End Property

    ''' <summary>
    ''' Write-only: the host must set this before tokens are used, and the reference cannot be read
    ''' back through this class.
    ''' </summary>
    Public WriteOnly Property Engine_Tokens() As CEngine_Tokens
        Set(ByVal value As CEngine_Tokens)
            mobjEngine_Tokens = value
        End Set
    End Property

    Public WriteOnly Property RunSettings() As CRunSettings
        Set(ByVal value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public WriteOnly Property Abort() As CAbort
        Set(ByVal value As CAbort)
            mobjAbort = value
        End Set
    End Property

    Public WriteOnly Property FileTemplates() As FOXCore.CFileTemplates
        Set(ByVal value As FOXCore.CFileTemplates)
            mobjFileTemplates = value

        End Set
    End Property

    Public WriteOnly Property Core() As CCore
        Set(ByVal value As CCore)
            mobjCore = value
        End Set
    End Property

    Public WriteOnly Property Project() As CProject
        Set(ByVal value As CProject)
            mobjProject = value
        End Set
    End Property

    Public WriteOnly Property ActionDefs() As CActionDefs
        Set(ByVal value As CActionDefs)
            mobjActionDefs = value
        End Set
    End Property

    Public WriteOnly Property RunStack() As FOXProject.CStack
        Set(ByVal vobjRunStack As FOXProject.CStack)
            mobjRunStack = vobjRunStack
        End Set
    End Property

    Public WriteOnly Property Globals() As CGlobals
        Set(ByVal value As CGlobals)
            mobjGlobals = value
        End Set
    End Property

    Public WriteOnly Property DataImport() As CDataImport
        Set(ByVal value As CDataImport)
            mobjDataImport = value
        End Set
    End Property

    ''' <summary>
    ''' mobjScriptEngine is WithEvents, so this assignment wires the new engine's events to this
    ''' class and unhooks the old engine.
    ''' </summary>
    Public WriteOnly Property Engine_ScriptControl() As CEngine_ScriptControl
        Set(ByVal value As CEngine_ScriptControl)
            mobjScriptEngine = value
        End Set
    End Property

    Public WriteOnly Property DataEng() As CEngine_Database
        Set(ByVal value As CEngine_Database)
            mobjDataEng = value
        End Set
    End Property

    Public Property LookupList() As FOXCore.CLookupList 'JIRA-3170 By Val 
        Get
            ' Assigning to the property name returns the value, the same as Return.
            LookupList = mobjLookupList
        End Get
        Set(ByVal vobjLookupListEng As FOXCore.CLookupList)
            mobjLookupList = vobjLookupListEng
        End Set
    End Property

    Public ReadOnly Property LookupLists() As FOXCore.CLookupLists
        Get
            ' Reads through the project on every call; if Project has not been set, mobjProject is
            ' Nothing and this throws NullReferenceException.
            LookupLists = mobjProject.LookupLists
        End Get
    End Property

    Public WriteOnly Property Variables() As CVariables
        Set(ByVal vobjVariables As CVariables)
            mobjVariables = vobjVariables
        End Set
    End Property

    Public WriteOnly Property SessionSettings() As CSessionSettings
        Set(ByVal value As CSessionSettings)
            mobjSessionSettings = value
        End Set
    End Property

    Public WriteOnly Property FTWin32Helper() As CWin32Helper
        Set(ByVal value As CWin32Helper)
            mobjWin32Helper = value
        End Set
    End Property

    Public WriteOnly Property CurrentUser() As CUser
        Set(ByVal value As CUser)
            mobjUser = value
        End Set
    End Property

    'JIRA-3105
    Public Property LicenseActivationHelper() As FOXClientLicense.CLicenseActivationHelper
        Get
            Return mobjLicActivationHelper
        End Get
        Set(value As FOXClientLicense.CLicenseActivationHelper)
            mobjLicActivationHelper = value
        End Set
    End Property

    'MVP_Language
    Public Property LanguageEngine() As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(value As FOXLanguage.CLanguage)
            mobjLanguage = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Creates only the helpers this class owns; everything else arrives later through the
    ''' properties.
    ''' </summary>
    Public Sub New()
        ' The whole body shares one Try, so a failure at any step leaves every later field
        ' Nothing; for example, if the encryption engine throws, mobjNWCAPI and the message are
        ' never set.
        Try
            mobjConst = New FOXConstants.CConstants
            'SAL-837 Cleanup win32API calls masses
            mobjSound = New CSound()
            'SAL-837 Cleanup win32API calls masses
            mobjFTWin32API = New FOXWin32API.CWin32APIHelper()

            'SAL-663
            mobjEngine_Encryption = New FOXEncryption.CAESEncryption()
            ' Created before any property can be set, so the Diag setter normally finds it in
            ' place.
            mobjNWCAPI = New IxsaZo.CNWCAPI()

            ' The message is fixed text joined with the product name constant, built once here and
            ' not per call.
            mstrCOMPUTHINK_CONTENTVERSE_ERROR = ("Contentverse Actions are not supported in this version of " & FOXConstants.modConstants_ProductInfo.gstrPRODUCT_NAME_FOXTROT & ".") 'FP-1463
        Catch ex As Exception
            'do not UI log this error. prevents setup actions from running and the UI log is stopping runtime.
        End Try
    End Sub

End Class
