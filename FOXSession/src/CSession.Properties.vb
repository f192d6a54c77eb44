Option Strict Off
Option Explicit On

Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEncrypt
Imports FOXEncryption
Imports FOXEnum
Imports FOXPDFCom
Imports FOXProject
Imports FOXRunTime
Imports FOXTarget
Imports FOXTech
Imports GalvaTor
Imports FOXTechHllapi
Imports IxsaZo
Imports FOXTechPDF
Imports FOXTechSlack
Imports LandeZa
Imports FOXThemes
Imports FOXTokens
Imports FOXWin32API
Imports FOXWin32
Imports FOXTechAI
Imports FOXTechImages
Imports FOXClientLicense
Imports DraroRa
Imports FOXLanguage
Imports FOXTechShortCuts
Imports FOXEncryptionHelper


Partial Public Class CSession
	Implements IControlCore
	Implements ISession

    'Mnaged only by session currenty
    'Both project and Run
    'Connections

    'Excel

    'PDF
    'Email Accounts

#Region "PROPERTIES"

    '****************************************************************************************************
    'Store the collection of all actions available to the application
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property ActionDefs() As FOXProject.CActionDefs
        Get
            ActionDefs = mobjActionDefs
        End Get
    End Property
    '****************************************************************************************************
    'Store the collection of all action group definitions available to the application
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property ActionGroupDefs() As FOXProject.CActionGroupDefs
        Get
            ActionGroupDefs = mobjActionGroupDefs
        End Get
    End Property
    '****************************************************************************************************
    'Holds the exe name so FOXEnterprise knows what process to cultivate
    '
    'Modified:
    '****************************************************************************************************
    Public Property AppExeName() As String

        Get
            ' Read from and written to session settings, so the value lasts as long as the
            ' settings object, not this property.
            AppExeName = mobjSessionSettings.AppExeName
        End Get

        Set(ByVal Value As String)
            mobjSessionSettings.AppExeName = Value
        End Set

    End Property
    '****************************************************************************************************
    'Manages the run state of a bot
    '
    'Modified: 02/05/2009 - #44
    '****************************************************************************************************
    Public Property BotRunState() As CBotRunState
        Get
            BotRunState = mobjBotRunState
        End Get
        Set(ByVal Value As CBotRunState)
            mobjBotRunState = Value
        End Set
    End Property
    '****************************************************************************************************
    'Store the build definitions for specifying version number and built date
    '
    'Modified:
    '****************************************************************************************************
    Public Property BuildDef() As CBuildDef Implements ISession.BuildDef
        Get
            BuildDef = mobjBuildDef
        End Get

        Set(ByVal Value As CBuildDef)
            mobjBuildDef = Value
            ' A loaded project shares the session's build definition; with no project loaded, only
            ' the session keeps it.
            If Not mobjProject Is Nothing Then mobjProject.BuildDef = mobjBuildDef
        End Set
    End Property
    '****************************************************************************************************
    'Handles all properties, methods, events related to the command line
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property CommandLine() As CCommandLine
        Get
            CommandLine = mobjCommandLine
        End Get
    End Property
    '****************************************************************************************************
    'Store the session constants
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property Constants() As CConstants
        Get
            Constants = mobjConstants
        End Get
    End Property
    '****************************************************************************************************
    'Currently have a "Core" property for all classes.  Here we set the session property that propagates
    'to those that are instantiated by the session object.
    '
    'Modified:
    '****************************************************************************************************
    Public Property Core() As CCore Implements IControlCore.Core, ISession.Core

        Get
            Core = mobjCore
        End Get

        Set(ByVal Value As CCore)
            ' mobjTarget and mobjRun are used without a Nothing check, so both must exist before
            ' Core is assigned. Only the tokens engine is optional.
            mobjCore = Value
            ' The Excel and PDF connection collections under the target get the core directly as
            ' well as through mobjTarget.
            mobjTarget.Target_Excel.ExcelConnections.Core = Value
            mobjTarget.Target_PDF.PdfConnections.Core = Value
            mobjTarget.Core = Value
            mobjRun.RunSettings.Core = Value
            If Not mobjEngine_Tokens Is Nothing Then mobjEngine_Tokens.Core = Value
        End Set

    End Property
    '****************************************************************************************************
    'There should only ever be one user in an application
    '
    'Modified: 07/13/12 - #355 Support basic for local dlls
    '****************************************************************************************************
    Public Property CurrentUser() As CUser Implements ISession.CurrentUser
        Get
            CurrentUser = mobjCurrentUser
        End Get

        Set(ByVal Value As CUser)

            Dim e_lang As FOXEnum.genmLanguage
            Dim e_langFeature As FOXEnum.genmFeatureID

            ' Raised before the new user is stored, so handlers still see the previous user
            ' through CurrentUser.
            RaiseEvent UserWillChange()

            ' Raised before any component is switched to the new user; the matching completion is
            ' UserChangeCompleted below.
            RaiseEvent BeginSessionRecordUpdate()

            ' Value must not be Nothing: the language lookup below reads preferences from this
            ' object straight after the assignment.
            mobjCurrentUser = Value

            mobjTarget.CurrentUser = mobjCurrentUser
            If mobjProject IsNot Nothing Then
                mobjProject.CurrentUser = Value
            End If
            mobjRun.CurrentUser = mobjCurrentUser
            If mobjEngine_Tokens IsNot Nothing Then
                mobjEngine_Tokens.CurrentUser = Value
            End If
            '07/13/12 - #355 Support basic for local dlls
            e_lang = mobjCurrentUser.FTOPrefVal(FOXEnum.genmFTO.eMRUCurrentLanguage)
            ' Zero means the language needs no license check; it stays zero for US English and for
            ' any fallback to it.
            e_langFeature = 0
            ' An unknown, null or undefined language falls back to US English, so the LanguageDefs
            ' lookups below always find an entry.
            If e_lang = FOXEnum.genmLanguage.Language_Unknown OrElse e_lang = FOXEnum.genmLanguage.Language_Null OrElse Not mobjLanguage.LanguageDefs.Exists(e_lang) Then
                e_lang = FOXEnum.genmLanguage.Language_US_English
            End If
            ' US English is never license-gated; any other language keeps its feature ID for the
            ' edition check.
            If mobjLanguage.LanguageDefs(e_lang).LangFeatureID <> FOXEnum.genmFeatureID.Language_US_English Then
                e_langFeature = mobjLanguage.LanguageDefs(e_lang).LangFeatureID
            End If
            ' Without a license activation helper, no edition check runs and any defined language
            ' is accepted.
            If mobjLicActivationHelper IsNot Nothing AndAlso e_langFeature <> 0 Then
                ' A language the edition does not allow is replaced by US English and written back
                ' into the user's preference, so the same fallback applies without a repeat check.
                If CInt(mobjLicActivationHelper.Edition.Features.ItemByFeatureID(e_langFeature).Value) <> FOXEnum.genmFeaturePermissionType2.eFeaturePermissionType_Allow Then
                    e_lang = FOXEnum.genmLanguage.Language_US_English
                    mobjCurrentUser.FTOPref(FOXEnum.genmFTO.eMRUCurrentLanguage).SetValue(e_lang, True)
                End If
            End If
            ' The language is applied only after the fallbacks above, so it never sets a language
            ' the edition does not allow.
            SetLanguage(e_lang, False)
            ' Raised after the language is set, so handlers see the user and the language
            ' together.
            RaiseEvent UserChangeCompleted()
            ' Recent documents are refreshed after UserChangeCompleted handlers have run.
            mobjCurrentUser.FTOPrefs.FTO_RefreshRecentDocs()

        End Set

    End Property
    '****************************************************************************************************
    'For database engine access
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property DataEng() As FOXCore.CEngine_Database
        Get
            DataEng = mobjEngine_Database
        End Get

    End Property
    '****************************************************************************************************
    'For data preparation from an Excel or Tab-delimited file
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property DataImport() As FOXCore.CDataImport
        Get
            DataImport = mobjDataImport
        End Get
    End Property
    '****************************************************************************************************
    'Variable to communicate with the diagnostic window
    '
    'Modified:
    '****************************************************************************************************
    Public Property Diag() As FOXDiag.CDiag Implements ISession.Diag, IControlCore.Diag, IControlCore.Diagnostics

        Get
            Diag = mobjDiag
        End Get

        Set(ByVal Value As FOXDiag.CDiag)

            ' Any failing assignment is logged through MyPrintErr, and Resume Next continues with
            ' the next statement. One component that cannot take the diagnostic window does not
            ' stop the rest.
            On Error GoTo ErrorHandler

            mobjDiag = Value

            'Pass in the diagnostic window to the following classes
            mobjTarget.Diag = mobjDiag
            ' Run, data import and command line are assigned without a Nothing check. If one is
            ' missing, the error is logged and the remaining components are still updated.
            mobjRun.Diag = mobjDiag
            If Not mobjEngine_Search Is Nothing Then mobjEngine_Search.Diag = mobjDiag
            mobjDataImport.Diag = mobjDiag
            mobjCommandLine.Diag = mobjDiag
            If Not mobjScreenInfo Is Nothing Then mobjScreenInfo.Diag = mobjDiag
            If Not mobjProject Is Nothing Then mobjProject.Diag = mobjDiag
            If Not mobjEngine_Database Is Nothing Then mobjEngine_Database.Diag = mobjDiag
            If Not mobjEngine_Tokens Is Nothing Then mobjEngine_Tokens.Diag = mobjDiag
            If Not mobjVariables Is Nothing Then mobjVariables.Diag = mobjDiag
            If Not mobjImportTemplate Is Nothing Then mobjImportTemplate.Diag = mobjDiag
            ' The email collection is created lazily, so it may not exist yet. In that case it
            ' picks up mobjDiag when EmailAccounts first creates it.
            If Not mobjEmailAccounts Is Nothing Then mobjEmailAccounts.Diag = mobjDiag
            If Not mobjSlackConnections Is Nothing Then mobjSlackConnections.Diag = mobjDiag
            If Not mobjSQLConnections Is Nothing Then mobjSQLConnections.Diag = mobjDiag
            If Not mobjLookupLists Is Nothing Then mobjLookupLists.Diag = mobjDiag
            If Not mobjLinkedProjects Is Nothing Then mobjLinkedProjects.Diag = mobjDiag
            If Not mobjNWCConnections Is Nothing Then mobjNWCConnections.Diag = mobjDiag

            On Error Resume Next

            Exit Property

ErrorHandler:

            Dim lngErrNum As Integer
            Dim strErrDesc As String

            lngErrNum = Err.Number
            strErrDesc = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            ' Continues at the statement after the one that failed, not at the start of the
            ' setter.
            Resume Next

        End Set

    End Property
    '****************************************************************************************************
    'Store the close the diagnostic view
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property DiagnosticView() As CDiagnosticView
        Get
            DiagnosticView = mobjDiagnosticView
        End Get
    End Property
    '****************************************************************************************************
    'In demo mode the bots will ask for the default data pool path
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property DemoMode() As Boolean
        Get
            DemoMode = mobjSessionSettings.DemoMode
        End Get
    End Property
    '****************************************************************************************************
    'Maintain the condition of one time responsibilities such as Check DLLs at startup
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property DLLChecker() As CDLLChecker
        Get
            ' Returns Nothing when session settings have not been created.
            If Not mobjSessionSettings Is Nothing Then
                DLLChecker = mobjSessionSettings.DLLChecker
            End If
        End Get
    End Property
    '****************************************************************************************************
    'Current state of the user for editing mouse sequences
    '
    'Modified:
    '****************************************************************************************************
    Public Property EditingMouseSequence() As Boolean

        Get
            EditingMouseSequence = mobjSessionSettings.EditingMouseSequence
        End Get

        Set(ByVal Value As Boolean)
            mobjSessionSettings.EditingMouseSequence = Value
        End Set

    End Property
    '****************************************************************************************************
    'Create the collection of email accounts (only one object to create them)
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property EmailAccounts() As GalvaTor.CEmailAccounts
        Get

            'Put object in collection
            If mobjEmailAccounts Is Nothing Then

                'Instantiate the object
                mobjEmailAccounts = New GalvaTor.CEmailAccounts
                ' Created on first access only, so every caller shares one collection. Creating it
                ' needs mobjRun and the current Project to be available.
                With mobjEmailAccounts

                    'Pass the diagnostic window
                    .Diag = mobjDiag

                    'Pass the settings for the application
                    .RunSettings = mobjRun.RunSettings

                    'Handle the dirty flag
                    .Dirty = Project.Dirty

                    'Handle Publish Setting in Project
                    .Publish = Project.Publish

                    ' The session's credentials object is handed to the collection when it is
                    ' created.
                    .Credentials = mobjCredentials

                End With

            End If

            EmailAccounts = mobjEmailAccounts

        End Get

    End Property
    '****************************************************************************************************
    'Create the collection of emulator connections below it
    '
    'Modified:
    '****************************************************************************************************
    Public ReadOnly Property EmulatorConnections() As FOXTechHllapi.CEmulatorConnections
        Get
            ' The session holds no emulator collection of its own; this always returns the one
            ' owned by the HLLAPI target.
            EmulatorConnections = mobjTarget.Target_HLLAPI.EmulatorConnections
        End Get
    End Property
    '****************************************************************************************************
    'Create the encryption objects and interface
    '
    'Modified: 08/30/2007 Now the Session_Initialize() function does NOT hardcode the encryption engine
    '****************************************************************************************************
    Public Property Engine_Encryption() As CEngine_Encryption
        Get
            Engine_Encryption = mobjEncryption
        End Get
        Set(ByVal value As CEngine_Encryption)
            ' Replaceable after start-up; the session does not pass the new engine on to any other
            ' component here.
            mobjEncryption = value
        End Set
    End Property

#End Region

End Class
