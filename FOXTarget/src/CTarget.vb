Imports FOXEnum
Imports FOXProject

''' <summary>
''' The session's targets in one object: the session creates it, hands it the shared services once
''' and reaches each target through its Target_* property. The services set here are passed on to
''' the targets that use them, and the targets' requests to the user are raised again as its own events.
''' </summary>
Public Class CTarget : Implements IDisposable
    ''' <summary>
    ''' Declared WithEvents so the handlers near the end of the class, with their Handles clauses,
    ''' can forward this target's requests to the user. Most of the shared services set below are
    ''' passed to this target, including several that no other target here receives.
    ''' </summary>
    Private WithEvents mobjTarget_None As New CTarget_NoTarget
    ''' <summary>
    ''' These targets are created with the object and are ReadOnly. Each Target_* property below
    ''' therefore returns the same instance for the whole life of this object, and callers may keep
    ''' the reference they get.
    ''' </summary>
    Private ReadOnly mobjTarget_SQL As New CTarget_SQL
    Private ReadOnly mobjTarget_UIA As New FOXTargetTech.CTarget_UIA
    Private ReadOnly mobjTarget_SAP As New FOXTargetTech.CTarget_SAP
    Private ReadOnly mobjTargetHelper As New FOXTargetTech.CTarget_Helper
    Private ReadOnly mobjTarget_Browser As New FOXTargetTech.CTarget_Browser
    Private ReadOnly mobjTarget_Images As New FOXTechImages.CTarget_Images
    Private ReadOnly mobjTarget_Excel As New CTarget_Excel
    Private ReadOnly mobjTarget_HLLAPI As New CTarget_HLLAPI
    Private ReadOnly mobjTarget_PDF As New CTarget_PDF
    Private ReadOnly mobjTarget_FTP As New CTarget_FTP
    Private ReadOnly mobjTarget_Email As New CTarget_Email
    Private ReadOnly mobjTarget_Slack As New CTarget_Slack
    Private ReadOnly mobjTarget_Python As New CTarget_Python
    Private ReadOnly mobjTarget_Windows As New CTarget_Windows
    Private ReadOnly mobjTarget_WindowsMenus As New CTarget_WindowsMenus
    Private ReadOnly mobjTarget_File As New CTarget_File
    Private ReadOnly mobjTarget_Loops As New CTarget_Loops
    Private ReadOnly mobjTargetInfo As New CTargetInfo
    ''' <summary>
    ''' Field initializers run in declaration order, so mobjTarget_Excel (declared above) already
    ''' exists when this line reads its ExcelConnections. The Excel handlers stay bound to the
    ''' collection object read here at construction.
    ''' </summary>
    Private WithEvents mobjExcelConnections As MibeVik.CExcelConnections = mobjTarget_Excel.ExcelConnections
    ''' <summary>
    ''' Backing field for Diag. The getter returns it and the setter passes the same value on to the
    ''' targets.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag
    Private mobjTheme As FOXThemes.CTheme
    Private mobjMainImageList As ImageList
    ''' <summary>
    ''' Set by Dispose so that any later call returns at once.
    ''' </summary>
    Private mblnDisposed As Boolean

#Region "Events"
    ''' <summary>
    ''' The ByRef parameters let a listener write back values such as btnResponse. The forwarding
    ''' handler passes its own ByRef arguments to RaiseEvent, so the answer reaches the target that
    ''' asked.
    ''' </summary>
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult)
    Public Event FTNotify(ByRef strMsg As String)
    Public Event WinLog(ByVal strMsg As String, ByVal intAPIRetCode As Integer, ByVal strCallerName As String)
    Public Event WinLogSimpleEntry(ByVal strMsg As String, ByVal intNumOfBlankLines As Integer)
    Public Event SendDDECommand(ByVal strCommand As String, ByVal strChannel As String)
    ''' <summary>
    ''' The listener returns the entered value, the response and blnSuccess through these ByRef
    ''' parameters, and they flow back to the No-target action that raised the request.
    ''' </summary>
    Public Event ShowPrompt(ByRef objAction As CAction, ByRef strValue As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    ''' <summary>
    ''' Like ShowPrompt, but the user name and password also come back ByRef to the caller.
    ''' </summary>
    Public Event ShowPromptCredential(ByRef objAction As CAction, ByRef strCredential As String, ByRef strUsername As String, ByRef strPassword As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean)
    Public Event ShowFileFolderPromptDialog(ByRef objAction As CAction, ByRef strUserSelection As String, ByRef blnSuccess As Boolean)
    ''' <summary>
    ''' blnPromptForDirtySave and blnAutoSave are forwarded unchanged from the No-target target.
    ''' </summary>
    Public Event TerminateSession(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean)
    Public Event RequestDisplayMsgBox(ByVal strMessage As String, ByVal venmMessageStyle As MsgBoxStyle, ByVal strTitle As String)
    Public Event BringTinyFormToFront()
    Public Event DisplayReport(ByVal venmReportType As genmReportType, ByVal blnPrintThenClose As Boolean, ByVal strSavePath As String)
    Public Event RequestViewChangeEvent(ByVal venmNewView As genmViewCenterView)
    Public Event RequestResetFoxtrot()
    Public Event HTMLDocLog(ByVal strMsg As String, ByVal strCallerName As String, ByRef objHTMLDoc As mshtml.HTMLDocument)
    Public Event EmailWebpage(ByVal strEmailAddress As String, ByVal strSubject As String, ByVal strBody As String)
    Public Event RequestOpenImagePreviewForm()
    Public Event RequestCloseImagePreviewForm()
    Public Event RequestOpenImageViewerForm()
    Public Event RequestCloseImageViewerForm()
    Public Event BasicTargetingToggled()
    Public Event ExcelConnectionAdded()
    Public Event ExcelConnectionChanged(ByVal objExcelConnection As MibeVik.CExcelConnection, ByVal strOriginalLetter As String)
    Public Event PdfConnectionAdded(ByVal objPdfConnection As FOXTechPDF.CPdfConnection)
    Public Event PdfConnectionChanged(ByVal objPdfConnection As FOXTechPDF.CPdfConnection, ByVal strOriginalLetter As String)
#End Region

#Region "Targets"
    ''' <summary>
    ''' Each Target_* property returns the instance created with this object, never a new one, so
    ''' state kept in a target lasts between calls.
    ''' </summary>
    Public ReadOnly Property Target_None As CTarget_NoTarget
        Get
            Return mobjTarget_None
        End Get
    End Property

    Public ReadOnly Property Target_SQL As CTarget_SQL
        Get
            Return mobjTarget_SQL
        End Get
    End Property

    Public ReadOnly Property Target_UIA As FOXTargetTech.CTarget_UIA
        Get
            Return mobjTarget_UIA
        End Get
    End Property

    Public ReadOnly Property Target_SAP As FOXTargetTech.CTarget_SAP
        Get
            Return mobjTarget_SAP
        End Get
    End Property

    Public ReadOnly Property TargetHelper As FOXTargetTech.CTarget_Helper
        Get
            Return mobjTargetHelper
        End Get
    End Property

    Public ReadOnly Property Target_Browser As FOXTargetTech.CTarget_Browser
        Get
            Return mobjTarget_Browser
        End Get
    End Property

    Public ReadOnly Property Target_Images As FOXTechImages.CTarget_Images
        Get
            Return mobjTarget_Images
        End Get
    End Property

    Public ReadOnly Property Target_Excel As CTarget_Excel
        Get
            Return mobjTarget_Excel
        End Get
    End Property

    Public ReadOnly Property Target_HLLAPI As CTarget_HLLAPI
        Get
            Return mobjTarget_HLLAPI
        End Get
    End Property

    Public ReadOnly Property Target_PDF As CTarget_PDF
        Get
            Return mobjTarget_PDF
        End Get
    End Property

    Public ReadOnly Property Target_FTP As CTarget_FTP
        Get
            Return mobjTarget_FTP
        End Get
    End Property

    Public ReadOnly Property Target_Email As CTarget_Email
        Get
            Return mobjTarget_Email
        End Get
    End Property

    Public ReadOnly Property Target_Slack As CTarget_Slack
        Get
            Return mobjTarget_Slack
        End Get
    End Property

    Public ReadOnly Property Target_Python As CTarget_Python
        Get
            Return mobjTarget_Python
        End Get
    End Property

    Public ReadOnly Property Target_Windows As CTarget_Windows
        Get
            Return mobjTarget_Windows
        End Get
    End Property

    Public ReadOnly Property Target_WindowsMenus As CTarget_WindowsMenus
        Get
            Return mobjTarget_WindowsMenus
        End Get
    End Property

    Public ReadOnly Property Target_File As CTarget_File
        Get
            Return mobjTarget_File
        End Get
    End Property

    Public ReadOnly Property Target_Loops As CTarget_Loops
        Get
            Return mobjTarget_Loops
        End Get
    End Property

    Public ReadOnly Property TargetInfo As CTargetInfo
        Get
            Return mobjTargetInfo
        End Get
    End Property
#End Region

#Region "Shared services"
    ''' <summary>
    ''' The setter stores the value and then assigns the same object to the No-target, SQL, UIA and
    ''' helper targets. Setting it again replaces each of those references.
    ''' </summary>
    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
            mobjTarget_None.Diag = value
            mobjTarget_SQL.Diag = value
            mobjTarget_UIA.Diag = value
            mobjTargetHelper.Diag = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only with no backing field here: the engine lives only in the No-target and SQL
    ''' targets, so reading it back has to go through them.
    ''' </summary>
    Public WriteOnly Property DataEng As FOXCore.CEngine_Database
        Set(value As FOXCore.CEngine_Database)
            mobjTarget_None.DataEng = value
            mobjTarget_SQL.DataEng = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-property stored on this object; its setter does not pass the value on to any target.
    ''' </summary>
    Public Property Credentials As FOXCore.CCredentials

    ''' <summary>
    ''' Forwarded to the No-target and SQL targets and not stored here, so a reassignment affects
    ''' new reads in both targets.
    ''' </summary>
    Public WriteOnly Property Variables As FOXCore.CVariables
        Set(value As FOXCore.CVariables)
            mobjTarget_None.Variables = value
            mobjTarget_SQL.Variables = value
        End Set
    End Property

    ''' <summary>The project's lookup lists; the no-target actions read them through the project.</summary>
    Public Property Lists As FOXCore.CLookupLists

    ''' <summary>
    ''' Forwarded to the No-target and SQL targets; there is no getter.
    ''' </summary>
    Public WriteOnly Property CurrentUser As FOXCore.CUser
        Set(value As FOXCore.CUser)
            mobjTarget_None.CurrentUser = value
            mobjTarget_SQL.CurrentUser = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the No-target and SQL targets, which use it for action errors and execution
    ''' status.
    ''' </summary>
    Public WriteOnly Property RunSettings As FOXCore.CRunSettings
        Set(value As FOXCore.CRunSettings)
            mobjTarget_None.RunSettings = value
            mobjTarget_SQL.RunSettings = value
        End Set
    End Property

    ''' <summary>
    ''' The same stack object reaches the No-target target through its RunStack property and the SQL
    ''' target through its Stack property.
    ''' </summary>
    Public WriteOnly Property Stack As CStack
        Set(value As CStack)
            mobjTarget_None.RunStack = value
            mobjTarget_SQL.Stack = value
        End Set
    End Property

    ''' <summary>
    ''' The No-target actions read lookup lists and linked projects from this project, so it must be
    ''' set before those actions run.
    ''' </summary>
    Public WriteOnly Property Project As CProject
        Set(value As CProject)
            mobjTarget_None.Project = value
            mobjTarget_SQL.Project = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the No-target and SQL targets.
    ''' </summary>
    Public WriteOnly Property ActionDefs As CActionDefs
        Set(value As CActionDefs)
            mobjTarget_None.ActionDefs = value
            mobjTarget_SQL.ActionDefs = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned to the No-target target alone.
    ''' </summary>
    Public WriteOnly Property Abort As FOXCore.CAbort
        Set(value As FOXCore.CAbort)
            mobjTarget_None.Abort = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the No-target and SQL targets.
    ''' </summary>
    Public WriteOnly Property Engine_Tokens As FOXTokens.CEngine_Tokens
        Set(value As FOXTokens.CEngine_Tokens)
            mobjTarget_None.Engine_Tokens = value
            mobjTarget_SQL.Engine_Tokens = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to five objects, adding the SAP target and the helper to the No-target, SQL and
    ''' UIA targets. The No-target target reads it for hub and bot mode.
    ''' </summary>
    Public WriteOnly Property SessionSettings As FOXCore.CSessionSettings
        Set(value As FOXCore.CSessionSettings)
            mobjTarget_None.SessionSettings = value
            mobjTarget_SQL.SessionSettings = value
            mobjTarget_UIA.SessionSettings = value
            mobjTarget_SAP.SessionSettings = value
            mobjTargetHelper.SessionSettings = value
        End Set
    End Property

    ''' <summary>
    ''' The No-target actions call this core's TranslateEntireString on their property values, so it
    ''' is needed before they run.
    ''' </summary>
    Public WriteOnly Property Core As FOXCore.CCore
        Set(value As FOXCore.CCore)
            mobjTarget_None.Core = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned to the No-target target alone.
    ''' </summary>
    Public WriteOnly Property FTWin32Helper As FOXWin32.CWin32Helper
        Set(value As FOXWin32.CWin32Helper)
            mobjTarget_None.FTWin32Helper = value
        End Set
    End Property

    ''' <summary>
    ''' Has no storage of its own: both the getter and the setter go through the No-target target,
    ''' so the two always agree.
    ''' </summary>
    Public Property LicenseActivationHelper As FOXClientLicense.CLicenseActivationHelper
        Get
            Return mobjTarget_None.LicenseActivationHelper
        End Get
        Set(value As FOXClientLicense.CLicenseActivationHelper)
            mobjTarget_None.LicenseActivationHelper = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only in the No-target target, where its Lang calls supply the status and error texts.
    ''' </summary>
    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjTarget_None.LanguageEngine
        End Get
        Set(value As FOXLanguage.CLanguage)
            mobjTarget_None.LanguageEngine = value
        End Set
    End Property

    ''' <summary>
    ''' Kept here and not passed to any target.
    ''' </summary>
    Public Property Theme As FOXThemes.CTheme
        Get
            Return mobjTheme
        End Get
        Set(value As FOXThemes.CTheme)
            mobjTheme = value
        End Set
    End Property

    ''' <summary>
    ''' Kept here and not passed to any target.
    ''' </summary>
    Public Property MainImageList As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            mobjMainImageList = value
        End Set
    End Property
#End Region

#Region "Events of the targets"
    ''' <summary>
    ''' Passes the ByRef arguments straight on, so whatever a listener of this class writes into
    ''' btnResponse is what the No-target target sees.
    ''' </summary>
    Private Sub mobjTarget_None_FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult) Handles mobjTarget_None.FTQuery
        RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)
    End Sub

    ''' <summary>
    ''' Logging requests from the No-target target are raised again with the same arguments.
    ''' </summary>
    Private Sub mobjTarget_None_WinLog(ByVal strMsg As String, ByVal intAPIRetCode As Integer, ByVal strCallerName As String) Handles mobjTarget_None.WinLog
        RaiseEvent WinLog(strMsg, intAPIRetCode, strCallerName)
    End Sub

    Private Sub mobjTarget_None_WinLogSimpleEntry(ByVal strMsg As String, ByVal intNumOfBlankLines As Integer) Handles mobjTarget_None.WinLogSimpleEntry
        RaiseEvent WinLogSimpleEntry(strMsg, intNumOfBlankLines)
    End Sub

    ''' <summary>
    ''' The DDE command and channel are passed through untouched.
    ''' </summary>
    Private Sub mobjTarget_None_SendDDECommand(ByVal strCommand As String, ByVal strChannel As String) Handles mobjTarget_None.SendDDECommand
        RaiseEvent SendDDECommand(strCommand, strChannel)
    End Sub

    ''' <summary>
    ''' strValue, Response and blnSuccess are passed ByRef through RaiseEvent, so the prompt's
    ''' result reaches the action that asked for it.
    ''' </summary>
    Private Sub mobjTarget_None_ShowPrompt(ByRef objAction As CAction, ByRef strValue As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean) Handles mobjTarget_None.ShowPrompt
        RaiseEvent ShowPrompt(objAction, strValue, Response, blnSuccess)
    End Sub

    ''' <summary>
    ''' The credential fields filled in by the listener travel back through the ByRef chain to the
    ''' No-target target.
    ''' </summary>
    Private Sub mobjTarget_None_ShowPromptCredential(ByRef objAction As CAction, ByRef strCredential As String, ByRef strUsername As String, ByRef strPassword As String, ByRef Response As genmMsgBoxResult, ByRef blnSuccess As Boolean) Handles mobjTarget_None.ShowPromptCredential
        RaiseEvent ShowPromptCredential(objAction, strCredential, strUsername, strPassword, Response, blnSuccess)
    End Sub

    ''' <summary>
    ''' Raised again here so the session, which listens to this object rather than to the target,
    ''' can end itself.
    ''' </summary>
    Private Sub mobjTarget_None_TerminateSession(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean) Handles mobjTarget_None.TerminateSession
        RaiseEvent TerminateSession(blnPromptForDirtySave, blnAutoSave)
    End Sub

    ''' <summary>
    ''' The message, style and title are forwarded unchanged.
    ''' </summary>
    Private Sub mobjTarget_None_RequestDisplayMsgBox(ByVal strMessage As String, ByVal venmMessageStyle As MsgBoxStyle, ByVal strTitle As String) Handles mobjTarget_None.RequestDisplayMsgBox
        RaiseEvent RequestDisplayMsgBox(strMessage, venmMessageStyle, strTitle)
    End Sub

    Private Sub mobjTarget_None_BringTinyFormToFront() Handles mobjTarget_None.BringTinyFormToFront
        RaiseEvent BringTinyFormToFront()
    End Sub

    ''' <summary>
    ''' The report type, print flag and save path are forwarded unchanged.
    ''' </summary>
    Private Sub mobjTarget_None_DisplayReport(ByVal venmReportType As genmReportType, ByVal blnPrintThenClose As Boolean, ByVal strSavePath As String) Handles mobjTarget_None.DisplayReport
        RaiseEvent DisplayReport(venmReportType, blnPrintThenClose, strSavePath)
    End Sub

    ''' <summary>
    ''' The connection passed by the Excel collection is dropped, because this class's
    ''' ExcelConnectionAdded event carries no argument.
    ''' </summary>
    Private Sub mobjExcelConnections_ExcelConnectionAdded(ByVal objExcelConnection As MibeVik.CExcelConnection) Handles mobjExcelConnections.ExcelConnectionAdded
        RaiseEvent ExcelConnectionAdded()
    End Sub

    ''' <summary>
    ''' The connection and its original letter are passed on unchanged.
    ''' </summary>
    Private Sub mobjExcelConnections_ExcelConnectionChanged(ByVal objExcelConnection As MibeVik.CExcelConnection, ByVal strOriginalLetter As String) Handles mobjExcelConnections.ExcelConnectionChanged
        RaiseEvent ExcelConnectionChanged(objExcelConnection, strOriginalLetter)
    End Sub
#End Region

    ''' <summary>
    ''' Repeated calls are harmless, because the flag check returns before any target is disposed a
    ''' second time.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mblnDisposed Then Exit Sub
        ' The flag is set before the targets are disposed. If one target's Dispose throws, the
        ' targets after it are skipped, and a later call does not try again.
        mblnDisposed = True
        ' Disposes the No-target, SQL, UIA, SAP and helper targets, in that order.
        mobjTarget_None.Dispose()
        mobjTarget_SQL.Dispose()
        mobjTarget_UIA.Dispose()
        mobjTarget_SAP.Dispose()
        mobjTargetHelper.Dispose()
    End Sub
End Class
