' Exposes the session's settings, engines, connections and state as properties, most of them thin
' accessors over fields of this partial class. Several setters pass the new value on to the target
' subsystem and other child objects, so those children hold the same instance the session does.
' The connection and project getters build their object on first read and wire it to diagnostics
' and to the project's Dirty and Publish values. Some setters dereference mobjTarget,
' mobjCommandLine, mobjRun or mobjEngine_Database without a check, so those objects must exist
' before these setters run. Several setters raise events only when the value really changes.
Imports FOXCore.modGlobals
Imports FOXEnum.modEnum
Imports FOXClientLicense.modLicense
Imports FOXDiag.modDiag
Imports System.Drawing
Imports System.Management
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports FOXTarget.modTarget
Imports FOXTarget.modReport
Imports IxsaZo.modNWCDispatch
Imports FOXProject.modProject
Imports GalvaTor.modEmail
Imports FOXTechEncrypt.modEncrypt
Imports DraroRa
Imports FOXTech.modHRPAConst
Imports FOXCore
Imports FOXEnum
Imports FOXThemes
Imports FOXTarget
Imports FOXProject
Imports FOXTechHllapi
Imports FOXWin32
Imports FOXClientLicense
Imports GalvaTor
Imports FOXTokens
Imports FOXLanguage
Imports FOXDiag
Imports IxsaZo
Imports FOXTechSlack
Imports LandeZa
Partial Public Class CSession
   Implements System.IDisposable
   Implements IControlCore
   Implements ISession

#Region " MEMBER VARIABLES "


#End Region

#Region " EVENTS "
#End Region

#Region " PROPERTIES "

   Public Property Engine_ScriptControl() As CEngine_ScriptControl
      Get
         Return mobjEngine_ScriptControl
      End Get
      Set(ByVal Value As CEngine_ScriptControl)
         mobjEngine_ScriptControl = Value
      End Set
   End Property

   Public Property Engine_Search() As CEngine_Search
      Get
         Return mobjEngine_Search
      End Get
      Set(ByVal Value As CEngine_Search)
         mobjEngine_Search = Value
      End Set
   End Property

   Public ReadOnly Property Engine_Tokens() As CEngine_Tokens
      Get
         Return mobjEngine_Tokens
      End Get
   End Property

   Public Property EventLog() As Boolean
      Get
         Return mblnEventLog
      End Get
      Set(ByVal Value As Boolean)
         ' The message is sent only when the flag flips, so repeated writes of the same value stay
         ' silent. Setting True while already True sends nothing; setting False afterwards sends
         ' the "Stopped" text.
         If Value <> mblnEventLog Then
            mblnEventLog = Value
            SessionNotify("Event Logging " & CStr(IIf(mblnEventLog, "Started.", "Stopped")))
         End If
      End Set
   End Property

   Public ReadOnly Property ExePath() As String
      Get
         ' Read through the session settings object, so mobjSessionSettings must be assigned
         ' before this is read.
         Return mobjSessionSettings.ExePath
      End Get
   End Property

   Public Property ExplodeFormLayoutEngines() As Boolean
      Get
         Return mblnExplodeFormLayoutEngines
      End Get
      Set(ByVal Value As Boolean)
         ' The event carries the new value and fires only on a real change, so listeners can
         ' rebuild layouts without guarding against duplicate notifications.
         If Value <> mblnExplodeFormLayoutEngines Then
            mblnExplodeFormLayoutEngines = Value
            RaiseEvent ExplodeFormLayoutEnginesEvent(mblnExplodeFormLayoutEngines)
         End If
      End Set
   End Property

   Public ReadOnly Property FileTemplates() As CFileTemplates
      Get
         Return mobjFileTemplates
      End Get
   End Property

   ''' <summary>
   ''' No local field backs this flag; it lives on the license activation helper, so reading or
   ''' writing it needs that helper to be assigned.
   ''' </summary>
   Public Property BotMode() As Boolean
      Get
         Return mobjLicActivationHelper.BotMode
      End Get
      Set(ByVal Value As Boolean)
         mobjLicActivationHelper.BotMode = Value
      End Set
   End Property

   Public Property FoxtrotAppIcon() As Icon
      Get
         Return mobjFoxtrotAppIcon
      End Get
      Set(ByVal Value As Icon)
         mobjFoxtrotAppIcon = Value
      End Set
   End Property

   Public Property FoxtrotVersion() As String
      Get
         ' The version string is kept in the session settings, so replacing SessionSettings also
         ' changes what this property returns.
         Return mobjSessionSettings.FoxtrotVersion
      End Get
      Set(ByVal Value As String)
         mobjSessionSettings.FoxtrotVersion = Value
      End Set
   End Property

   Public Property FoxtrotX() As Boolean
      Get
         Return gblnFoxtrotX
      End Get
      Set(ByVal Value As Boolean)
         gblnFoxtrotX = Value
      End Set
   End Property

   Public Property FTWin32Helper() As CWin32Helper Implements ISession.FTWin32Helper
      Get
         Return mobjFTWin32
      End Get
      Set(ByVal Value As CWin32Helper)
         ' Any error in this setter is logged through MyPrintErr, then Resume Next carries on with
         ' the following statement. A failure while handing the helper to the target therefore
         ' does not stop the machine-name lookup.
         On Error GoTo ErrorHandler
         mobjFTWin32 = Value
         ' The target receives the value even when it is Nothing, but the machine name is
         ' refreshed only for a non-null helper. Clearing the helper leaves the last known name in
         ' place.
         mobjTarget.FTWin32Helper = mobjFTWin32
         If mobjFTWin32 IsNot Nothing Then
            gstrLocalMachineName = mobjFTWin32.GetComputerName()
         End If
         ' Turns off the error handler before leaving, so a normal exit never falls into the
         ' ErrorHandler block.
         On Error Resume Next
         Exit Property
ErrorHandler:
         Dim intErrNum As Integer = Err.Number
         Dim strErrDesc As String = Err.Description
         MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
         Resume Next
      End Set
   End Property

   Public Property Globals() As CGlobals Implements ISession.Globals
      Get
         Return mobjGlobals
      End Get
      Set(ByVal value As CGlobals)
         ' Only the None, Email and Python targets receive the globals here. The other target
         ' kinds are not updated by this setter.
         mobjGlobals = value
         mobjTarget.Target_None.Globals = value
         mobjTarget.Target_Email.Globals = value
         mobjTarget.Target_Python.Globals = value
      End Set
   End Property

   Public Property HelpFilePath() As String
      Get
         Return gstrHelpFilePath
      End Get
      Set(ByVal Value As String)
         gstrHelpFilePath = Value
      End Set
   End Property

   Public Property HTMLDocStatus() As genmHTMLDocStatus
      Get
         Return mvenmHTMLDocStatus
      End Get
      Set(ByVal value As genmHTMLDocStatus)
         mvenmHTMLDocStatus = value
      End Set
   End Property

   Public ReadOnly Property ImportTemplate() As CImportTemplate
      Get
         Return mobjImportTemplate
      End Get
   End Property

   Public Property IsBotLicOverRide() As Boolean Implements ISession.IsBotLicOverRide
      Get
         Return mblnBotLicenseOverRide
      End Get
      Set(ByVal value As Boolean)
         mblnBotLicenseOverRide = value
      End Set
   End Property

   ''' <summary>
   ''' Each child is checked for Nothing, so the engine can be set before those children exist. A
   ''' child created later does not get the engine from this setter and has to be given it
   ''' separately.
   ''' </summary>
   Public Property LanguageEngine() As CLanguage Implements IControlCore.LanguageEngine
      Get
         Return mobjLanguage
      End Get

      Set(ByVal value As CLanguage)
         mobjLanguage = value

         If mobjTarget IsNot Nothing Then
            mobjTarget.LanguageEngine = mobjLanguage
         End If

         If mobjEngine_Tokens IsNot Nothing Then
            mobjEngine_Tokens.LanguageEngine = value
         End If

         If mobjCommandLine IsNot Nothing Then
            mobjCommandLine.LanguageEngine = value
         End If

         If mobjImportTemplate IsNot Nothing Then
            mobjImportTemplate.LanguageEngine = value
         End If

         If mobjVariables IsNot Nothing Then
            mobjVariables.LanguageEngine = value
         End If

         If mobjProject IsNot Nothing Then
            mobjProject.LanguageEngine = value
         End If


         If mobjLookupLists IsNot Nothing Then
            mobjLookupLists.LanguageEngine = value
         End If

         If mobjLinkedProjects IsNot Nothing Then
            mobjLinkedProjects.LanguageEngine = value
         End If

      End Set
   End Property

   Public Property LicenseActivationHelper() As FOXClientLicense.CLicenseActivationHelper Implements ISession.LicenseActivationHelper
      Get
         Return mobjLicActivationHelper
      End Get
      Set(ByVal Value As FOXClientLicense.CLicenseActivationHelper)
         ' The target and command line receive the helper only when it is not Nothing. The edition
         ' step below reads from the helper on every call, so callers pass a real helper.
         mobjLicActivationHelper = Value
         If mobjLicActivationHelper IsNot Nothing Then
            mobjTarget.LicenseActivationHelper = mobjLicActivationHelper
            mobjCommandLine.LicenseActivationHelper = mobjLicActivationHelper
         End If

         ' Going through the Project property creates the project if needed, so the edition is
         ' always recorded on it. Linked projects are updated only if they already exist.
         Project.Edition = mobjLicActivationHelper.Edition

         If mobjLinkedProjects IsNot Nothing Then
            mobjLinkedProjects.Edition = mobjLicActivationHelper.Edition
         End If
      End Set
   End Property

   Public ReadOnly Property LinkedProjects() As CLinkedProjects
      Get
         Return mobjLinkedProjects
      End Get
   End Property

   Public ReadOnly Property LookupLists() As CLookupLists
      Get
         Return mobjLookupLists
      End Get
   End Property

   Public Property MainForm As Form
      Set(value As Form)
         mobjMainForm = value
      End Set
      Get
         Return mobjMainForm
      End Get
   End Property
   ''' <summary>
   ''' Holds the main form's rectangle from before targeting started. Nothing in this file assigns
   ''' it.
   ''' </summary>
   Public ReadOnly Property MainFormPosBeforeTargeting() As CRect
      Get
         Return mobjMainFormRectBeforeTargeting
      End Get
   End Property

   Public Property MainImageList() As ImageList Implements ISession.MainImageList, IControlCore.MainImageList
      Get
         Return mobjMainImageList
      End Get
      Set
         ' The image list is mirrored into the target so that both share the same instance.
         mobjMainImageList = Value
         mobjTarget.MainImageList = Value
      End Set
   End Property

   Public Property ManagerConfigPath() As String
      Get
         Return mstrManagerConfigPath
      End Get
      Set(ByVal value As String)
         mstrManagerConfigPath = value
      End Set
   End Property


   ''' <summary>
   ''' Switches the browser target between normal targeting and mouse-sequence mode by turning four
   ''' HTML document event handlers on or off together.
   ''' </summary>
   Public Property MouseSequenceTargeting() As Boolean
      Get
         Return mobjSessionSettings.MouseSequenceTargeting
      End Get
      Set(ByVal Value As Boolean)
         mobjSessionSettings.MouseSequenceTargeting = Value
         ' The current target element is cleared every time this setter runs, even when the value
         ' is unchanged, so a stale element from the previous mode is never reused.
         mobjTarget.Target_Browser.ClearCurrentTargetElem()

         ' Branches on the value read back from the settings object rather than on Value, so the
         ' handlers follow whatever the settings actually stored.
         If mobjSessionSettings.MouseSequenceTargeting Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
               mobjDiag.AddTraceDivider(">")
               mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "STARTED Mouse Sequence Targeting Mode -> mobjSessionSettings.MouseSequenceTargeting = True -> ADD HTMLDocument Event Handler for -> OnClick, OnMouseOver, OnMouseMove, OnMouseUp")
               mobjDiag.AddTraceDivider(">")
            End If

            'activate all of the HTMLDoc event handlers here to be driven by HTMLDocument
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnClick) = True
            ' OnClick, OnMouseOver, OnMouseMove and OnMouseUp are switched as a group. Toggling
            ' only some of them would leave the browser target half in sequence mode.
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseOver) = True
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseMove) = True
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseUp) = True

         Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
               mobjDiag.AddTraceDivider("<")
               mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "STOPPED Mouse Sequence Targeting Mode -> mobjSessionSettings.MouseSequenceTargeting = False -> REMOVE HTMLDocument Event Handler for -> OnClick, OnMouseOver, OnMouseMove, OnMouseUp")
               mobjDiag.AddTraceDivider("<")
            End If
            'de-activate all of the HTMLDoc event handlers here to be driven by HTMLDocument
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnClick) = False
            ' These mirror the four activations above, so turning the mode off removes every
            ' handler it added.
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseOver) = False
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseMove) = False
            mobjTarget.Target_Browser.HandleHTMLDocEvent(genmHTMLEventType.OnMouseUp) = False
         End If

      End Set
   End Property

   Public ReadOnly Property NWCConnections() As CNWCConnections
      Get
         ' The collection is created on the first read and reused after that. Its Diag, Dirty and
         ' Publish values are copied once, at creation, and later changes to the project are not
         ' copied again.
         If mobjNWCConnections Is Nothing Then
            mobjNWCConnections = New CNWCConnections
            With mobjNWCConnections
               .Diag = mobjDiag
               ' Reading Project here may itself create the project, so this getter never sees a
               ' missing project.
               .Dirty = Project.Dirty
               .Publish = Project.Publish
            End With
         End If

         Return mobjNWCConnections
      End Get
   End Property

   Public ReadOnly Property Credentials() As CCredentials
      Get
         ' Built lazily like the other connection collections. It takes its Dirty and Publish
         ' values from the project at the moment of first access.
         If mobjCredentials Is Nothing Then
            mobjCredentials = New CCredentials
            mobjCredentials.Dirty = Project.Dirty
            mobjCredentials.Diag = mobjDiag
            mobjCredentials.Publish = Project.Publish
         End If

         Return mobjCredentials
      End Get
   End Property

   Public ReadOnly Property PdfConnections() As FOXTechPDF.CPdfConnections
      Get
         ' No local copy is kept; the PDF connections always come from the target's PDF target.
         Return mobjTarget.Target_PDF.PdfConnections
      End Get

   End Property

   Public ReadOnly Property Project() As CProject
      Get
         ' Created on first read with HasClipboard set. A project created this way gets no
         ' LanguageEngine or SessionSettings from those setters unless they run again afterwards.
         If mobjProject Is Nothing Then
            mobjProject = New CProject()
            mobjProject.HasClipboard = True
         End If

         Return mobjProject
      End Get
   End Property

   Public ReadOnly Property Ready() As Boolean
      Get
         Return mblnReady
      End Get
   End Property

   Public WriteOnly Property HubClient() As CHubClient
      Set(ByVal value As CHubClient)
         mobjHubClient = value
      End Set
   End Property

   Public WriteOnly Property ServiceClient() As CServiceClient
      Set(ByVal value As CServiceClient)
         mobjServiceClient = value
      End Set
   End Property
   Public ReadOnly Property RPM As Double
      Get
         Return mdblRPM
      End Get
   End Property
   Public ReadOnly Property Run() As CRun
      Get
         Return mobjRun
      End Get
   End Property

   Public Property RunCount() As Integer
      Get
         Return mintRunCounter
      End Get
      Set(ByVal Value As Integer)
         mintRunCounter = Value
      End Set
   End Property

   Public ReadOnly Property ScreenInfo() As CScreenInfo
      Get
         Return mobjScreenInfo
      End Get
   End Property

   Public Property SessionID() As String Implements ISession.SessionID
      Get
         Return mstrSessionID
      End Get
      Set(ByVal Value As String)
         ' The event fires only on a real change. VB string comparison treats Nothing and an empty
         ' string as equal, so switching between those two raises nothing.
         If mstrSessionID <> Value Then
            mstrSessionID = Value
            RaiseEvent SessionIDChanged()
         End If
      End Set
   End Property

   Public ReadOnly Property SessionNumber() As Integer Implements ISession.SessionNumber

      Get
         ' The number returned depends on the licensed product. For example, Hub gives the bot
         ' licence number, Semaphore gives the semaphore number, and Edit gives the FTX licence
         ' number only for a LitePlus workstation, otherwise the semaphore number. Any other
         ' product gives -1.
         Select Case mobjLicActivationHelper.CurrentProduct
            Case genmProduct.genmProductHub
               Return mintBotLicNum

            Case genmProduct.genmProductSemaphore
               Return mintSemNum

            Case genmProduct.genmProductEdit
               ' Needs mobjWorkstation to be assigned whenever the current product is Edit.
               If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseTypeLitePlus Then
                  Return mintFTXLicNum
               Else
                  Return mintSemNum
               End If
            Case Else
               Return -1
         End Select
      End Get
   End Property

   Public Property SessionSettings() As CSessionSettings Implements ISession.SessionSettings
      Get
         Return mobjSessionSettings
      End Get
      Set(ByVal Value As CSessionSettings)
         mobjSessionSettings = Value
         ' The import template, token engine, project and linked projects are checked for Nothing.
         ' The database engine, run, target with its helpers, and command line are assigned
         ' directly, so they must already exist when settings are replaced.
         If mobjImportTemplate IsNot Nothing Then
            mobjImportTemplate.SessionSettings = Value
         End If
         If mobjEngine_Tokens IsNot Nothing Then
            mobjEngine_Tokens.SessionSettings = Value
         End If
         If mobjProject IsNot Nothing Then
            mobjProject.SessionSettings = Value
         End If
         mobjEngine_Database.SessionSettings = Value
         mobjRun.SessionSettings = Value
         mobjTarget.SessionSettings = Value
         ' SendInput is reached through TargetHelper, so the helper is given the settings before
         ' its SendInput member.
         mobjTarget.TargetHelper.SessionSettings = Value
         mobjTarget.Target_Browser.SessionSettings = Value
         mobjTarget.Target_File.SessionSettings = Value
         mobjTarget.Target_Excel.SessionSettings = Value
         mobjTarget.TargetHelper.SendInput.SessionSettings = Value
         mobjTarget.Target_Windows.SessionSettings = Value
         mobjCommandLine.SessionSettings = Value
         If mobjLinkedProjects IsNot Nothing Then
            mobjLinkedProjects.SessionSettings = Value
         End If
      End Set
   End Property


   Public Property SelectedEmailAccount As CEmailAccount
      Get
         Return mobjSelectedEmailAccount
      End Get
      Set(value As CEmailAccount)
         mobjSelectedEmailAccount = value

      End Set
   End Property
   Public ReadOnly Property SilentMode() As Boolean
      Get
         ' Read straight from the current settings object, so it changes whenever SessionSettings
         ' is replaced.
         Return mobjSessionSettings.SilentMode
      End Get
   End Property

   Public ReadOnly Property SlackConnections() As CSlackConnections
      Get
         ' Lazily created and wired the same way as the NWC connections, with values copied only
         ' at creation.
         If mobjSlackConnections Is Nothing Then
            mobjSlackConnections = New CSlackConnections
            With mobjSlackConnections
               .Diag = mobjDiag
               .Dirty = Project.Dirty
               .Publish = Project.Publish
            End With
         End If

         Return mobjSlackConnections
      End Get
   End Property

   Public Property SpecialItems() As CSpecialItems
      Get
         Return mobjSpecialItems
      End Get
      Set(ByVal value As CSpecialItems)
         mobjSpecialItems = value
      End Set
   End Property

   Public Property Status() As genmSessionStatus Implements ISession.Status
      Get
         Return mvenmSessionStatus
      End Get
      Set(ByVal Value As genmSessionStatus)
         ' Rewriting the current status is a no-op, and only Stopped, Running, Paused and
         ' Targeting are accepted. Any other value is dropped silently, with no events.
         If (Value = mvenmSessionStatus) Then Exit Property
         Select Case Value
            Case genmSessionStatus.genmSessionStatusStopped,
           genmSessionStatus.genmSessionStatusRunning,
           genmSessionStatus.genmSessionStatusPaused,
           genmSessionStatus.genmSessionStatusTargeting
               'CONTINUE
            Case Else
               'EXIT
               Exit Property
         End Select

         ' Raised before the field changes, with the old status, so handlers reading Status here
         ' still see the previous value.
         RaiseEvent StatusWillChange(mvenmSessionStatus)

         RaiseEvent BeginSessionRecordUpdate()

         ' The events run in a fixed order: StatusWillChange (old status),
         ' BeginSessionRecordUpdate, the assignment, StatusChangeCompleted (new status), then
         ' BeginSessionRecordUpdate again.
         mvenmSessionStatus = Value

         RaiseEvent StatusChangeCompleted(mvenmSessionStatus)

         ' A second record update after the change lets listeners capture the session in its new
         ' status as well as its old one.
         RaiseEvent BeginSessionRecordUpdate()

      End Set
   End Property

   Public Property StayOnTop() As Boolean
      Get
         Return mblnStayOnTop
      End Get
      Set(ByVal Value As Boolean)
         ' On a real change the user's stay-on-top preference is also written. True maps to "only
         ' while running" and False maps to "never", then the event carries the new flag.
         If mblnStayOnTop <> Value Then
            mblnStayOnTop = Value
            If Value Then
               mobjCurrentUser.FTOPref(genmFTO.genmFTOStayOnTopPreference).SetValue(genmStayOnTopPreference.genmStayOnTopOnlyWhileRunning, True)
            Else
               mobjCurrentUser.FTOPref(genmFTO.genmFTOStayOnTopPreference).SetValue(genmStayOnTopPreference.genmStayOnTopNever, True)
            End If
            RaiseEvent StayOnTopChanged(mblnStayOnTop)
         End If
      End Set
   End Property

   Public ReadOnly Property SQLConnections() As CSQLConnections
      Get
         ' Created on first read. Diagnostics, run settings, project Dirty and Publish,
         ' credentials and the DLL checker are all copied at that moment.
         If mobjSQLConnections Is Nothing Then
            mobjSQLConnections = New CSQLConnections
            With mobjSQLConnections
               .Diag = mobjDiag
               ' Needs mobjRun to exist, since its RunSettings are read here.
               .RunSettings = mobjRun.RunSettings
               .Dirty = Project.Dirty
               .Publish = Project.Publish
               ' The credentials field is used as it stands, not through the Credentials property.
               ' Reading Credentials before this getter ensures the SQL connections receive a
               ' built CCredentials object.
               .Credentials = mobjCredentials
               .DLLChecker = mobjSessionSettings.DLLChecker
            End With
         End If

         Return mobjSQLConnections
      End Get
   End Property

   Public ReadOnly Property Target() As CTarget
      Get
         Return mobjTarget
      End Get
   End Property

   Public Property TargetEmulatorDef() As CEmulatorDef
      Get
         ' The result is returned by assigning to the property name, which gives the same value as
         ' a Return.
         TargetEmulatorDef = mobjTargetEmulatorDef
      End Get
      Set(ByVal value As CEmulatorDef)
         mobjTargetEmulatorDef = value
      End Set
   End Property

   Public ReadOnly Property TargetInfoDefs() As CTargetInfoDefs
      Get
         ' Read-only; the definitions are set elsewhere in the class and only exposed here.
         TargetInfoDefs = mobjTargetInfoDefs
      End Get
   End Property

   Public Property Targeting() As Boolean
      Get
         Return mobjSessionSettings.Targeting
      End Get
      Set(ByVal Value As Boolean)
         ' Errors are traced when tracing is on, always logged through MyPrintErr, and then
         ' execution resumes at the next statement. A failure in tracing therefore does not undo
         ' the settings change.
         On Error GoTo ErrorHandler
         mobjSessionSettings.Targeting = Value
         ' Like MouseSequenceTargeting, this branches on the stored setting, and the trace divider
         ' direction marks whether targeting started or stopped.
         If mobjSessionSettings.Targeting = True Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
               mobjDiag.AddTraceDivider(">")
               mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Started Targeting Mode -> mobjSessionSettings.Targeting = True")
               mobjDiag.AddTraceDivider(">")
            End If
         Else
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
               mobjDiag.AddTraceDivider("<")
               mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "STOPPED Targeting Mode -> mobjSessionSettings.Targeting = False")
               mobjDiag.AddTraceDivider("<")
            End If
         End If
         ' Disables the handler before the normal exit so that the error block runs only when an
         ' error occurs.
         On Error Resume Next
         Exit Property
ErrorHandler:
         Dim intErrNum As Integer = Err.Number
         Dim strErrDesc As String = Err.Description
         If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
         End If
         MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
         Resume Next
      End Set
   End Property

   Public Property Theme() As CTheme Implements IControlCore.Theme, ISession.Theme
      Get
         Return mobjTheme
      End Get
      Set(ByVal Value As CTheme)
         mobjTheme = Value
         ' TargetInfo receives the theme only when both it and the target exist. The next line
         ' sets the target's own theme without a check, so the target must be created first.
         If mobjTarget IsNot Nothing AndAlso mobjTarget.TargetInfo IsNot Nothing Then
            mobjTarget.TargetInfo.Theme = mobjTheme
         End If
         mobjTarget.Theme = Value
      End Set
   End Property

   Public ReadOnly Property Variables() As CVariables
      Get
         Return mobjVariables
      End Get
   End Property

   Public ReadOnly Property Version() As String
      Get
         ' A fixed value that does not depend on FoxtrotVersion or any setting.
         Return "1.0"
      End Get
   End Property
   Public Property DeclarationAdded() As Boolean
      Get
         Return mblnDeclarationAdded
      End Get
      Set(ByVal Value As Boolean)
         mblnDeclarationAdded = Value
      End Set
   End Property
   ''' <summary>
   ''' SessionNumber reads this workstation's licence type for the Edit product, so it should be set
   ''' before SessionNumber is read under that product.
   ''' </summary>
   Public Property Workstation() As CWorkstation Implements ISession.Workstation
      Get
         Return mobjWorkstation
      End Get
      Set(ByVal Value As CWorkstation)
         mobjWorkstation = Value
      End Set
   End Property
#End Region

End Class
