' Declares the private object fields a session keeps for its collaborators; WithEvents lets
' Handles clauses in other parts of this partial class receive their events.
Option Explicit On

Partial Public Class CSession
    Implements System.IDisposable, IControlCore, ISession

#Region "Events"

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Assigning a new object to any of these fields moves Handles-bound handlers to it, and
    ''' setting Nothing detaches them.
    ''' </summary>
    Private WithEvents mobjDiag As FOXDiag.CDiag
    Private WithEvents mobjProject As FOXProject.CProject
    Private WithEvents mobjSessionSettings As FOXCore.CSessionSettings
    Private WithEvents mobjCore As FOXCore.CCore
    Private WithEvents mobjCommandLine As CCommandLine
    Private WithEvents mobjCurrentUser As FOXCore.CUser
    Private WithEvents mobjDataImport As FOXCore.CDataImport
    Private WithEvents mobjEngine_Database As FOXCore.CEngine_Database
    Private WithEvents mobjImportTemplate As FOXCore.CImportTemplate
    Private WithEvents mobjFileTemplates As FOXCore.CFileTemplates
    Private WithEvents mobjRun As CRun

#End Region

End Class
