' Builds and tears down a session. The constructor creates each engine, collection and target
' helper, then wires them together by passing the project, definitions, parser and the run
' object's settings, stack, abort and loop trackers to every consumer. It then resets the status
' flags and raises the ready and record-update events. Dispose(Boolean) records the run counter
' through the license API, releases members in a fixed order and waits briefly;
' IDisposable.Dispose funnels into it. BotflowExists asks the license activation object for
' botflows matching a project path, machine and domain, and reports a match only when exactly one
' comes back. The constructor, Dispose(Boolean) and BotflowExists log errors and resume at the
' next statement rather than throwing.
Imports FOXClientLicense.modLicenseConstants

Imports FOXConstants.modConst
Imports FOXClientLicense.modLicense
Imports FOXClientLicense.modppAPI
Imports FOXCore.modEngine_Search
Imports FOXCore.modEngine_Tokens
Imports FOXCore.modEnumerations
Imports FOXCore.modGlobals
Imports FOXCore.modLanguage
Imports FOXCore.modProject
Imports FOXCore.modTypes
Imports FOXDiag.modDiag
Imports FOXDiag.modDiagError
Imports FOXEnum.modEnum
Imports FOXProject.modProjectConstants
Imports FOXSession.modSessionConstants
Imports FOXTarget.modTargetGlobals
Imports FOXTimer.modTimer
Imports FOXWin32.modWin32

Partial Public Class CSession
    Implements IControlCore, ISession, IDisposable

    ' NOTE - See the FOXSession.vb code file for the remainder of the class!


    '""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""
    ' Constructor:
    ' 
    '""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""
    Public Sub New(Optional ByRef objLicActivationHelper As CLicenseActivationHelper = Nothing)
        ' Create new Engine object and set it up:
        On Error GoTo Error_Handler
        ' Tracing is guarded by a Nothing check because the diagnostics object may be unset; the
        ' trace calls below repeat that guard.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' Initialize is raised before any member is created, so its handlers run while the engines
        ' and collections of this session are still unset.
        RaiseEvent Initialize()

        ' Develop "License Activation Helper Class" to identify licensed modules:
        If Not objLicActivationHelper Is Nothing Then
            ' The helper is stored only when one is passed. The later license hand-offs in this
            ' constructor each check the field for Nothing and are skipped when it is unset.
            mobjLicActivationHelper = objLicActivationHelper
        End If

        ' Create a new Application object:
        mobjConstants = New CConstants

        ' Create new (empty) Project object:
        mobjProject = New CProject
        mobjProject.HasClipboard = True

        ' Create new (empty) collection object for Action Group Definitions:
        mobjActionGroupDefs = New CActionGroupDefs(mobjLicActivationHelper)
        ' The helper was already given to the constructor above; the property is set again only
        ' when the helper is not Nothing.
        If Not mobjLicActivationHelper Is Nothing Then mobjActionGroupDefs.LicenseActivationHelper = mobjLicActivationHelper

        ' Create new (empty) collection object for Action Definitions:
        mobjActionDefs = New CActionDefs(mobjLicActivationHelper)
        mobjTargetInfoDefs = New CTargetInfoDefs

        ' Create core system objects before FTWin32 object:
        mobjEngine_Database = New CEngine_Database
        ' The target must exist before the project block below, because the project takes its
        ' Excel, emulator, FTP and PDF connection collections from the sub-objects of the target.
        mobjTarget = New CTarget
        If Not mobjLicActivationHelper Is Nothing Then mobjTarget.LicenseActivationHelper = mobjLicActivationHelper

        ' Instantiate Foxtrot top level collections and individual objects
        ' This prevents A LOT of nested object instantiation checking during Execution:
        mobjDataImport = New CDataImport
        mobjImportTemplate = New CImportTemplate
        mobjVariables = New CVariables
        mobjCredentials = New CCredentials
        mobjEmailAccounts = New CEmailAccounts
        mobjNWCConnections = New CNWCConnections
        mobjSlackConnections = New CSlackConnections
        mobjSQLConnections = New CSQLConnections
        mobjLookupLists = New CLookupLists

        'Special places to store some main form/desktop data during director wide operations:
        mobjMainFormRectBeforeTargeting = New CRect
        mobjScreenInfo = New CScreenInfo

        mobjFileTemplates = New CFileTemplates

        ' The search engine is wired only after the action definitions and project above exist,
        ' since it takes both.
        mobjEngine_Search = New CEngine_Search
        With mobjEngine_Search
            .ActionDefs = mobjActionDefs
            .Project = mobjProject
        End With

        mobjCommandLine = New FOXSession.CCommandLine()

        ' Pass the license activation helper object to appropriate managers and other modules/classes
        If Not mobjLicActivationHelper Is Nothing Then
            ' The command line receives the license helper only when one was stored.
            mobjCommandLine.LicenseActivationHelper = mobjLicActivationHelper
        End If

        ' The run object is created before the parser, target and project are wired, because they
        ' all read its RunSettings, Stack, Abort or LoopTrackers. If it were created below those
        ' blocks, each mobjRun member access there would fail and be logged by the handler.
        mobjRun = New CRun
        ' The run object gets a back-reference to this session.
        mobjRun.Session = Me
        ' The database engine is given the run settings of the run object, not a separate instance
        ' of its own.
        mobjEngine_Database.RunSettings = mobjRun.RunSettings

        ' Setup Script Document object to point to Variables collection and run settings:
        mobjEngine_ScriptControl = New CEngine_ScriptControl
        ' The script control takes the variables collection and the run settings, both created
        ' above.
        mobjEngine_ScriptControl.Variables = mobjVariables
        mobjEngine_ScriptControl.RunSettings = mobjRun.RunSettings


        mobjSpecialItems = New CSpecialItems

        ' set up LinkedProjects object:
        mobjLinkedProjects = New CLinkedProjects
        With mobjLinkedProjects
            ' LinkedProjects receives whatever the SessionSettings property returns at this point
            ' in construction.
            .SessionSettings = SessionSettings
            If Not mobjLicActivationHelper Is Nothing Then
                ' Edition comes from the helper only when one exists; otherwise this constructor
                ' leaves it unset.
                .Edition = mobjLicActivationHelper.Edition
            End If
        End With

        ' Set up parser:
        mobjEngine_Tokens = New CEngine_Tokens
        ' The parser receives the variables, database, lookup lists, project, script control and
        ' run-state members that the target and run object are also given below.
        With mobjEngine_Tokens
            .Variables = mobjVariables
            .Engine_Database = mobjEngine_Database
            .LookupLists = mobjLookupLists
            .Project = mobjProject
            .Engine_ScriptControl = mobjEngine_ScriptControl
            .Abort = mobjRun.Abort
            .Stack = mobjRun.Stack
            .LoopTrackers = mobjRun.LoopTrackers        ' Pass this so Loops1 can update certain parser tokens
            ' Target_Images is read from the target, which is another reason the target is created
            ' earlier.
            .Target_Images = mobjTarget.Target_Images
            .RunSettings = mobjRun.RunSettings
            .SpecialItems = mobjSpecialItems
        End With

        With mobjCommandLine
            .RunStack = mobjRun.Stack
            .RunSettings = mobjRun.RunSettings
            .Project = mobjProject
            .DataEng = mobjEngine_Database
        End With

        With mobjTarget
            .DataEng = mobjEngine_Database
            .Credentials = mobjCredentials
            .Variables = mobjVariables
            .Lists = mobjLookupLists
            ' mobjCurrentUser is passed as it stands at this point; this constructor does not
            ' assign it.
            .CurrentUser = mobjCurrentUser
            ' Pass references to objects to target:
            .RunSettings = mobjRun.RunSettings
            .Stack = mobjRun.Stack
            .Project = mobjProject
            .ActionDefs = mobjActionDefs
            .Abort = mobjRun.Abort
            .Engine_Tokens = mobjEngine_Tokens

        End With


        ' Inject lots of dependent pointers into Run class:
        With mobjRun
            .Project = mobjProject
            .Target = mobjTarget
            .CurrentUser = mobjCurrentUser
            .Variables = mobjVariables
            .LookupLists = mobjLookupLists
            .DataEng = mobjEngine_Database

        End With

        With mobjProject
            .Variables = mobjVariables
            .LookupLists = mobjLookupLists
            .FileTemplates = mobjFileTemplates
            .EmailAccounts = mobjEmailAccounts
            ' These connection collections come from the sub-objects of the target rather than
            ' from fields of this class.
            .ExcelConnections = mobjTarget.Target_Excel.ExcelConnections
            .EmulatorConnections = mobjTarget.Target_HLLAPI.EmulatorConnections
            .EmulatorDefs = mobjTarget.Target_HLLAPI.EmulatorDefs
            .FTPConnections = mobjTarget.Target_FTP.FtpConnections
            .Credentials = mobjCredentials
            .PdfConnections = mobjTarget.Target_PDF.PdfConnections
            .NWCConnections = mobjNWCConnections
            .SlackConnections = mobjSlackConnections
            .SQLConnections = mobjSQLConnections
            ' The project takes Stack, LiveStack, TestStack and LoopTrackers from the run object,
            ' so all four must already exist.
            .Stack = mobjRun.Stack
            .LiveStack = mobjRun.LiveStack
            .RunSettings = mobjRun.RunSettings
            .LoopTrackers = mobjRun.LoopTrackers
            .TestStack = mobjRun.TestStack
            .Engine_Database = mobjEngine_Database
            .ActionsDefs = mobjActionDefs
            .SpecialItems = mobjSpecialItems
            .LinkedProjects = mobjLinkedProjects
        End With

        With mobjEmailAccounts
            .RunSettings = mobjRun.RunSettings
            .Credentials = mobjCredentials
        End With

        With mobjSQLConnections
            .RunSettings = mobjRun.RunSettings
        End With

        ' Give Target_Browser class the Stack object for the ControlInvoke method:
        With mobjTarget.Target_Browser
            ' Each target sub-object below gets only the subset of run settings, stack, abort,
            ' parser, project and definitions listed in its block. A sub-object with no block gets
            ' none of them from this constructor.
            .Stack = mobjRun.Stack
            .RunSettings = mobjRun.RunSettings  ' Give Target_Browser access to RunId and bln4ICVerify at run time
            .Abort = mobjRun.Abort              ' Provide visibility to the Abort collection object
            .Project = mobjProject              ' Pass access to the License info
            .ActionDefs = mobjActionDefs        ' Define for target HTML info (May 2016)
            .Engine_Tokens = mobjEngine_Tokens  ' To access PerformRunTimeSubstitutions method
            .TargetInfoDefs = mobjTargetInfoDefs
        End With

        With mobjTarget.Target_File
            .Project = mobjProject
            .Engine_Tokens = mobjEngine_Tokens
            .Variables = mobjVariables
        End With

        With mobjTarget.TargetHelper
            .RunSettings = mobjRun.RunSettings
            .EngineTokens = mobjEngine_Tokens
        End With

        With mobjTarget.Target_Loops
            .RunSettings = mobjRun.RunSettings
            .LoopTrackers = mobjRun.LoopTrackers
            .Project = mobjProject                ' NEW IN V7.2.1 FOR LICENSING
            .Engine_Tokens = mobjEngine_Tokens
        End With

        With mobjTarget.Target_WindowsMenus
            .Stack = mobjRun.Stack
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
        End With

        With mobjTarget.Target_Email
            .Stack = mobjRun.Stack
            .RunSettings = mobjRun.RunSettings
            .Project = mobjProject
            .Engine_Tokens = mobjEngine_Tokens
        End With

        With mobjTarget.Target_Excel
            .Stack = mobjRun.Stack
            .RunSettings = mobjRun.RunSettings
            .Abort = mobjRun.Abort
            .Project = mobjProject
            .Engine_Tokens = mobjEngine_Tokens
        End With

        ' SendInput is reached through TargetHelper, which is also handed whole to Target_Windows
        ' below.
        With mobjTarget.TargetHelper.SendInput
            .RunSettings = mobjRun.RunSettings
            .Abort = mobjRun.Abort
            .Engine_Tokens = mobjEngine_Tokens
        End With

        With mobjTarget.Target_Windows
            .RunSettings = mobjRun.RunSettings
            .Abort = mobjRun.Abort
            .Engine_Tokens = mobjEngine_Tokens
            ' Target_Windows is given the same TargetHelper object that the target exposes.
            .TargetHelper = mobjTarget.TargetHelper
            .ActionDefs = mobjActionDefs
            .Target_Images = mobjTarget.Target_Images
            .RunStack = mobjRun.Stack
        End With

        With mobjTarget.Target_PDF
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
            .Engine_Tokens = mobjEngine_Tokens
            .ActionDefs = mobjActionDefs
            .Project = mobjProject
            .RunStack = mobjRun.Stack
        End With

        With mobjTarget.Target_Python
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
            .Project = mobjProject
            .RunStack = mobjRun.Stack
            .ActionDefs = mobjActionDefs
            .FileTemplates = mobjFileTemplates
            .Engine_Tokens = mobjEngine_Tokens
            .Project = mobjProject

            ' Target_Python also receives the data import collection, as Target_None does below.
            .DataImport = mobjDataImport

        End With

        With mobjTarget.Target_UIA
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
            .Engine_Tokens = mobjEngine_Tokens
            .ActionDefs = mobjActionDefs
            .Project = mobjProject
            .RunStack = mobjRun.Stack
        End With

        With mobjTarget.Target_SAP
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
            .Engine_Tokens = mobjEngine_Tokens
            .ActionDefs = mobjActionDefs
            .Project = mobjProject
            .RunStack = mobjRun.Stack
        End With

        With mobjTarget.Target_None
            .Abort = mobjRun.Abort
            .RunSettings = mobjRun.RunSettings
            .Project = mobjProject
            .RunStack = mobjRun.Stack
            ' Target_None is the only sub-object here that receives the script control.
            .Engine_ScriptControl = mobjEngine_ScriptControl

            .ActionDefs = mobjActionDefs
            .FileTemplates = mobjFileTemplates
            .Engine_Tokens = mobjEngine_Tokens
            .Project = mobjProject

            .DataImport = mobjDataImport

            .Engine_ScriptControl = mobjEngine_ScriptControl
        End With

        With mobjTarget.Target_FTP

            .ActionDefs = mobjActionDefs
            .Project = mobjProject
        End With

        With mobjTarget.Target_Hllapi
            .Engine_Tokens = mobjEngine_Tokens
            ' The HLLAPI target shares the target-info definitions with Target_Browser.
            .TargetInfoDefs = mobjTargetInfoDefs
            .RunSettings = mobjRun.RunSettings
        End With

        With mobjTarget.Target_Slack
            .RunSettings = mobjRun.RunSettings
            ' Slack and SQL targets take the connection collections created at the top of the
            ' constructor.
            .SlackConnections = mobjSlackConnections
            .Project = mobjProject
        End With

        With mobjTarget.Target_SQL
            .SQLConnections = mobjSQLConnections
            .Project = mobjProject
        End With

        'Init Semaphore counter:
        mintSemNum = 0
        ' mintBotLicNum and mintFTXLicNum start at zero alongside the semaphore counter.
        mintBotLicNum = 0
        mintFTXLicNum = 0

        ' (used by Session.Launch at beginning)
        mvenmSessionStatus = genmSessionStatus.sesSTATUS_DISCONNECTED

        ' The session starts not ready, and ReadyChange below reports that state.
        mblnReady = False
        ' The HTML document status starts as complete.
        mvenmHTMLDocStatus = genmHTMLDocStatus.DOCSTAT_COMPLETE

        ' Event logging and stay-on-top both start off.
        mblnEventLog = False
        mblnStayOnTop = False

        ' These two events are raised only after every member is wired and the flags are reset.
        RaiseEvent ReadyChange()
        RaiseEvent BeginSessionRecordUpdate()

        ' When there is no diagnostics object, the constructor returns here and skips the exit
        ' trace.
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        Exit Sub

' Any error above is logged through MyPrintErr, then Resume Next continues with the following
' statement. Construction carries on even if one member fails to build, and later uses of that
' member are logged the same way.
Error_Handler:
        Dim intErrNum As Integer
        Dim strErrDescr As String
        'Resolves the Build and Enterprise debug insertion issue.
        intErrNum = Err.Number
        strErrDescr = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescr)
        Resume Next

    End Sub


    ' RPA2079 - Implement following:
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' Errors jump to Error_Handler, which logs them and resumes at the next statement, so one
        ' failed release does not stop the rest.
        On Error GoTo Error_Handler
        Dim intErrNum As Integer
        Dim strErrDescr As String
        Dim intReturnValue As Integer

        ' This guard turns a repeated call into a no-op, because mblnDisposedValue is set after
        ' the block.
        If Not mblnDisposedValue Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
                    ' blnDisposing only changes the trace text; the release steps below run the
                    ' same for both values.
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If
            ' Save run count on exit
            intReturnValue = pp_setvarnum(gptrPPRPA2FileHandle, 10, mintRunCounter)
            ' A pp_setvarnum result of 1 counts as success. Any other value is only traced, and
            ' disposal continues either way.
            If intReturnValue = 1 Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Successfully Saved Run Count to RPA2.lf")
                End If
            Else
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to Save Run Count to RPA2.lf")
                End If
            End If

            ' Members that expose Dispose are disposed before their field is cleared; the others
            ' are only set to Nothing.
            mobjConstants = Nothing
            mobjProject = Nothing
            mobjBotRunState = Nothing
            mobjMainForm = Nothing
            mobjMainImageList = Nothing
            mobjBuildDef = Nothing
            mobjTheme = Nothing
            ' Each disposable member is checked for Nothing first, so one that failed to build in
            ' the constructor is skipped instead of raising.
            If Not mobjEngine_Search Is Nothing Then
                mobjEngine_Search.Dispose()
                mobjEngine_Search = Nothing
            End If

            If Not mobjCommandLine Is Nothing Then
                mobjCommandLine.Dispose()
                mobjCommandLine = Nothing
            End If

            If Not mobjDiagnosticView Is Nothing Then
                mobjDiagnosticView.Dispose()
                mobjDiagnosticView = Nothing
            End If

            If Not mobjLanguage Is Nothing Then
                mobjLanguage.Dispose()
                mobjLanguage = Nothing
            End If

            ' The target is disposed before the run object, although the constructor cross-wired
            ' the two.
            If Not mobjTarget Is Nothing Then
                mobjTarget.Dispose()
                mobjTarget = Nothing
            End If

            If Not mobjRun Is Nothing Then
                mobjRun.Dispose()
                mobjRun = Nothing
            End If

            If Not mobjEngine_ScriptControl Is Nothing Then
                mobjEngine_ScriptControl.Dispose()
                mobjEngine_ScriptControl = Nothing
            End If
            mobjFTWin32 = Nothing
            If Not mobjProject Is Nothing Then
                'Release RPA object:
                mobjProject = Nothing
            End If
            If Not mobjEngine_Database Is Nothing Then
                'The following line should no longer be required but leave it in for now
                mobjEngine_Database = Nothing
            End If
            If Not mobjDataImport Is Nothing Then
                mobjDataImport.Dispose()
                mobjDataImport = Nothing
            End If
            If Not mobjImportTemplate Is Nothing Then
                mobjImportTemplate.Dispose()
                mobjImportTemplate = Nothing
            End If
            If Not mobjVariables Is Nothing Then
                'Handled in Project Dispose method
                mobjVariables = Nothing
            End If
            If Not mobjLookupLists Is Nothing Then
                'Handled in Project Dispose method
                mobjLookupLists = Nothing
            End If
            ' Release last reference to Current user & metadata object
            ' But DONOT dispose the object because both the main form AND the Preview Form are tied to it!
            mobjCurrentUser = Nothing
            ' Action and action group definitions are emptied with Clear before their fields are
            ' dropped.
            If Not mobjActionDefs Is Nothing Then
                mobjActionDefs.Clear()
                mobjActionDefs = Nothing
            End If
            If Not mobjActionGroupDefs Is Nothing Then
                mobjActionGroupDefs.Clear()
                mobjActionGroupDefs = Nothing
            End If
            If Not mobjTargetInfoDefs Is Nothing Then
                mobjTargetInfoDefs = Nothing
            End If
            If Not mobjFileTemplates Is Nothing Then
                mobjFileTemplates = Nothing
            End If
            If Not mobjSQLConnections Is Nothing Then
                mobjSQLConnections = Nothing
            End If
            'Release collection reference:
            If Not mobjSlackConnections Is Nothing Then
                mobjSlackConnections = Nothing
            End If
            'Release collection reference:
            If Not mobjNWCConnections Is Nothing Then
                mobjNWCConnections = Nothing
            End If

            mobjCore = Nothing
            mobjSessionSettings = Nothing
            mobjTargetEmulatorDef = Nothing
            mobjMainFormRectBeforeTargeting = Nothing
            If Not mobjScreenInfo Is Nothing Then
                mobjScreenInfo = Nothing
            End If
            mobjGlobals = Nothing
            ' The license helper, passed in by the caller, is dropped without being disposed.
            mobjLicActivationHelper = Nothing
            If Not mobjFoxtrotAppIcon Is Nothing Then
                mobjFoxtrotAppIcon.Dispose()
                mobjFoxtrotAppIcon = Nothing
            End If
            If Not mobjEmailAccounts Is Nothing Then
                mobjEmailAccounts = Nothing
            End If
            If Not mobjCredentials Is Nothing Then
                mobjCredentials.Dispose()
                mobjCredentials = Nothing
            End If
            If Not mobjLinkedProjects Is Nothing Then
                mobjLinkedProjects.Dispose()
                mobjLinkedProjects = Nothing
            End If

            mobjEncryption = Nothing
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> Run of FOXTimer.CHighPerformanceTimer in Dispose")
            End If
            ' Wait here for 0.1s just to permit other threads (GCs, all that lovely stuff) to happen, since some of this may take CPU time and, at least
            ' in one observed case, a fair amount of time. The 0.1s is arbitrary and just an estimate, since we just want to give it some time
            Dim objStartTimer As New CHighPerformanceTimer
            ' objStartTimer measures elapsed time from StartTimer, while objTimerChecker only
            ' supplies the Pause calls.
            Dim objTimerChecker As New CHighPerformanceTimer
            objStartTimer.StartTimer()
            Dim dblMilSecs As Double = 0
            ' Do...Loop Until always pauses at least once. It exits only when the elapsed time is
            ' strictly above 100 ms: readings of 50.2 then 100.4 leave after two pauses, but an
            ' exact 100.0 runs another pause.
            Do
                objTimerChecker.Pause(50)
                dblMilSecs = objStartTimer.GetElapsedMillisecs()
            Loop Until dblMilSecs > 100
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> Run of FOXTimer.CHighPerformanceTimer in Dispose")
            End If

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
            End If

            objTimerChecker = Nothing
            objStartTimer = Nothing
            ' mobjDiag is cleared last, after the exit trace, so tracing stays available through
            ' the whole release sequence.
            mobjDiag = Nothing
        End If
        ' The flag is set on every call, including calls that skipped the block.
        mblnDisposedValue = True

        'Resolves the Build and Enterprise debug insertion issue.
        On Error Resume Next
        Exit Sub

' Errors are traced and printed, then Resume Next continues with the statement after the one that
' failed, still inside the release sequence.
Error_Handler:
        intErrNum = Err.Number
        strErrDescr = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescr)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescr)

        'Resolves the Build and Enterprise debug insertion issue.
        Resume Next
    End Sub


    ' Use Sub New or Sub Dispose to free unmanaged collections.


    Public Sub Dispose() Implements IDisposable.Dispose
        ' RPA2079 Implement following:
        ' Do not change this code.  Put cleanup code in Dispose(Boolean Disposing) above.
        Dispose(True)
        ' The cleanup has already run through Dispose(True), so the runtime is told not to
        ' finalize this object.
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' The ByRef outputs intBotflowID, intProductKeyID and strSignature are written only when the
    ''' query returns exactly one botflow; otherwise they keep the caller's values and the function
    ''' returns False. blnDupError is not written here.
    ''' </summary>
    Public Function BotflowExists(ByVal strProjectFullPath As String, ByVal strDomainName As String, ByVal strMachineName As String,
                            ByRef intBotflowID As Integer, ByRef intProductKeyID As Integer, ByRef strSignature As String, ByRef blnDupError As Boolean) As Boolean
        ' Does this license arm the MIS Edition Pp_MultiCheck1 function for multiple license checks - IF Laptop then only ONE?
        Dim intReturnValue As Integer = 0
        Dim strErrDescr As String = String.Empty
        Dim arrBotflows() As BotflowInfo = Nothing
        Dim strProductKey As String = String.Empty
        Dim blnReturn As Boolean = False

        On Error GoTo Error_Handler
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' The function starts False; its final value is copied from blnReturn at the end.
        BotflowExists = False

        ' Without a helper or its LicenseActivation object, the method skips the query and returns
        ' False.
        If Not mobjLicActivationHelper Is Nothing AndAlso Not mobjLicActivationHelper.LicenseActivation Is Nothing Then
            ' MUST have a BotId for a device to do this check - BotIdentifier comes from Pp_MultiCheck call itself
            With mobjLicActivationHelper
                ' The product key sent to the query is read from the helper.
                strProductKey = .ProductKey
            End With

            With mobjLicActivationHelper.LicenseActivation
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef Call QueryBotflowByNames ( intBotflowId -> " & intBotflowID.ToString())
                End If

                ' The query takes the machine name before the domain name, the reverse of this
                ' method's parameter order. It fills arrBotflows, and intReturnValue and
                ' strErrDescr are traced when it returns False.
                If .QueryBotflowByNames(strProductKey, strProjectFullPath, strMachineName, strDomainName, arrBotflows, intReturnValue, strErrDescr) Then
                    ' A successful query that leaves arrBotflows as Nothing still ends with False.
                    If Not arrBotflows Is Nothing Then
                        ' The count must be exactly 1. Zero matches or two matches leave blnReturn
                        ' False and the outputs untouched, and the count is only traced.
                        If arrBotflows.Count = 1 Then
                            intBotflowID = arrBotflows(0).BotflowID
                            intProductKeyID = arrBotflows(0).ProductKeyID
                            strSignature = arrBotflows(0).Signature
                            blnReturn = True

                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Call QueryBotflowByNames Returning -> SUCCESS ( intBotflowId -> " & intBotflowID.ToString() & " Botflows count -> " & arrBotflows.Count.ToString() &
                                                                                 " Signature -> " & strSignature)
                            End If
                        Else
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Call QueryBotflowByNames Returning -> SUCCESS ( intBotflowId -> " & intBotflowID.ToString() & " Botflows count -> " & arrBotflows.Count.ToString())
                            End If
                        End If
                    End If


                    ' This success trace runs for any successful query, including ones without a
                    ' single match.
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Call QueryBotflowByNames Returning -> SUCCESS")
                    End If
                Else
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Call QueryBotflowByNames Returning -> (ErrNo=" & intReturnValue & ") " & "(ErrDes=" & strErrDescr & ")", 0, , True)
                    End If
                End If
            End With
        End If

        'Resolves the Build and Enterprise debug insertion issue.
        On Error Resume Next
        ' This line is reached after normal flow and, via Resume Next, after an error. The result
        ' is False unless the single-match branch completed.
        BotflowExists = blnReturn
        arrBotflows = Nothing
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        Exit Function
' Errors are traced and printed, then execution resumes at the statement after the failing one,
' which leads back to the result assignment above.
Error_Handler:
        Dim intErrNum As Integer
        Dim strErrDescr1 As String
        intErrNum = Err.Number
        strErrDescr1 = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescr1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescr1)
        'Resolves the Build and Enterprise debug insertion issue.
        Resume Next
    End Function

End Class
