' Starts a session, refreshes licence-server lists, and passes command-line, core and credential
' events on as session events or calls. StartSession checks the licence first and stops if it is
' refused; otherwise it logs the start, hooks browser window events, refreshes the website list,
' and sets up a new diagnostic view and the data engine from the workstation settings.
' UpdateBotflowListInfo and UpdateWebsiteListInfo read the server date and skip their queries
' unless forced or a day has passed. They store the results on the licence activation helper, and
' Handle_GetCurrentBotflowID matches the project's publish hash against those results. Most other
' members only forward a call or event to the interface, the run object or the token engine. Most
' methods use an On Error handler that reports the error and resumes at the next statement.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Threading
Imports FOXClientLicense
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports FOXTarget
Imports DraroRa
Imports FOXTokens

Partial Public Class CSession


#Region " Events "

#End Region

#Region " Private Data "

    ' Foxtrot's Data

#End Region

#Region " Private WithEvents Objects "
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The three ByRef arguments go unchanged to GetLicense, so whatever it assigns to them reaches
    ''' the caller. The order matters: nothing after the licence check runs unless the check passes.
    ''' The website list is refreshed without forcing, so the daily gate in UpdateWebsiteListInfo
    ''' applies here.
    ''' </summary>
    Public Function StartSession(ByRef strSplashScreenMessage As String,
                                        ByRef venmStartupStep As menmStartupStep,
                                        ByRef objRecordSet As DAO.Recordset) As Boolean Implements ISession.StartSession

        ' Because the handler below ends with Resume Next, a failing step is reported and skipped,
        ' and the function can still reach the True assignment at the end.
        On Error GoTo ErrorHandler

        ' Set the default return value.
        StartSession = False

        'Check license
        If GetLicense(strSplashScreenMessage, venmStartupStep, objRecordSet) = False Then
            ' The empty Then branch is the guard used throughout the class: trace only when a
            ' diagnostics object exists and tracing is on.
            If mobjDiag Is Nothing Then
            Else
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "GetLicense() Returned FALSE -> Foxtrot is NOT allowed to Start -> Return False")
                End If
            End If
            ' StartSession keeps the False set above, and no history entry, handler set-up or
            ' diagnostic view is created.
            Exit Function
        Else
            If mobjDiag Is Nothing Then
            Else
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "GetLicense() Returned TRUE -> Foxtrot is ALLOWED to Start")
                End If
            End If
        End If

        ' FOX - 3001 Foxtrot Session started.
        Call mobjCore.HistoryLogger.LogHistory(genmHistoryEventID.heFoxtrotSessionStarted)

        'Task 00639: IE 11 - Code Changes for Window of Interest
        'Cal explicitly to initialize the handlers for new and old browser
        Target.Target_Browser.Browsers.InitializeShellWindowsEventHandlers()

        'Initialize web site list info
        UpdateWebsiteListInfo()

        ' The manager configuration path is copied from the workstation settings when the session
        ' starts, so later changes to the workstation value are not picked up here.
        ManagerConfigPath = mobjWorkstation.ManagerConfigPath

        ' A fresh diagnostic view is built on each successful start. It receives the run and
        ' session settings, each target's connection collections, the Win32 helper, diagnostics
        ' and the encryption engine before anything can use it.
        mobjDiagnosticView = New CDiagnosticView
        mobjDiagnosticView.RunSettings = Run.RunSettings
        mobjDiagnosticView.SessionSettings = SessionSettings
        mobjDiagnosticView.Target_Browser = Target.Target_Browser
        mobjDiagnosticView.Target_ExcelApps = Target.Target_Excel.ExcelApps
        mobjDiagnosticView.Target_HLLAPI = Target.Target_HLLAPI
        mobjDiagnosticView.Target_PDFConnections = Target.Target_PDF.PdfConnections
        mobjDiagnosticView.Target_PDFDocs = Target.Target_PDF.PdfDocs
        mobjDiagnosticView.FTWin32Helper = FTWin32Helper
        mobjDiagnosticView.Diag = mobjDiag
        mobjDiagnosticView.Target = Target
        mobjDiagnosticView.Engine_Encryption = Engine_Encryption

        'task 23670 BTO - if users uses Access DSN as database on Workstation 
        'tab then Foxtrot will use CDAO proprties otherwise ADO 
        DataEng.UseDSN = mobjWorkstation.UseAccessDSN
        ' The DSN flag, DSN name and Excel option are copied into the data engine here, after the
        ' licence check, so any data access before this point does not see them.
        DataEng.AccessDSN = mobjWorkstation.AccessDSN
        DataEng.UseOfficeExcel = mobjWorkstation.UseOfficeforExcel 'Task 00328: OEE

        ' When tracing is on, the message-log flag and the three data-engine values just set are
        ' recorded, so the settings in effect can be checked from a trace.
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem( _
                    MethodBase.GetCurrentMethod, _
                    "mobjWorkstation.UseMsgLog = " & mobjWorkstation.UseMsgLog)
                mobjDiag.AddTraceItem( _
                    MethodBase.GetCurrentMethod, _
                    "Me.DataEng.UseDSN = " & DataEng.UseDSN)
                mobjDiag.AddTraceItem( _
                    MethodBase.GetCurrentMethod, _
                    "Me.DataEng.AccessDSN = " & DataEng.AccessDSN)
                mobjDiag.AddTraceItem( _
                    MethodBase.GetCurrentMethod, _
                    "Me.DataEng.UseOfficeExcel = " & DataEng.UseOfficeExcel)
            End If
        End If

        ' Set the return value.
        StartSession = True
        On Error Resume Next
        Exit Function
' Shared error path. It traces the error when tracing is on, prints it through MyPrintErr, and
' resumes at the statement after the one that failed.
ErrorHandler:
        ' Err is copied into locals first because the calls that follow can run their own error
        ' handling and reset it.
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Raises StopRecordingEvent and passes the cancel flag through unchanged. The session does no
    ''' recording work itself, and the listener decides whether to cancel or keep the recording.
    ''' </summary>
    Public Sub StopRecording(ByVal blnCancelRecording As Boolean)
        On Error GoTo ErrorHandler

        ' Now tell any attached GUI to respond. (We tell the Interface to do that, because we
        ' don't want to have the Session raising an event which must be handled by the
        ' Interface--it looks a bit messy).
        RaiseEvent StopRecordingEvent(blnCancelRecording)

        ' Return.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Raises an event only. The interface that handles UpdateSelectorIconEvent does the actual
    ''' icon update.
    ''' </summary>
    Public Sub UpdateSelectorIcon()
        On Error GoTo ErrorHandler

        ' We just tell the interface to do it. It knows about its versions of panels better than the Session.
        RaiseEvent UpdateSelectorIconEvent()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Also reached through mobjCommandLine_TerminateSession. Both flags go to the SessionTerminate
    ''' listeners unchanged, and the session itself saves and closes nothing.
    ''' </summary>
    Public Sub TerminateSession(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean)
        On Error GoTo ErrorHandler

        ' Raise the termination event.
        RaiseEvent SessionTerminate(blnPromptForDirtySave, blnAutoSave)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub
#End Region

#Region " Lic "

    ''' <summary>
    ''' Updates the version specific data.
    ''' </summary>
    ''' <param name="blnForceUpdate">Server always updates regardless of time. Client updates after 24 hours.</param>
    ''' <returns>Boolean value.</returns>
    Public Function UpdateBotflowListInfo(Optional ByVal blnForceUpdate As Boolean = False) As Boolean
        '## Version expiration does depend on server's time(UTC time).
        '## Runs multiple times -> Constructor, Active tab -> LoadEdition Event tab.
        Dim arrBotflowInfo() As modLicenseConstants.BotflowInfo = Nothing
        ' The JSON output of the server query is received here but not read by this method.
        Dim strServerJSONData As String = String.Empty
        Dim lngCode As Integer = 0
        Dim udtServerTimeInfo As New modLicenseConstants.ServerTimeInfo
        Dim datCurrentDate As Date = Nothing

        ' If an error occurs before the query, the handler resumes and the function keeps the
        ' False set on the next line.
        On Error GoTo ErrorHandler
        UpdateBotflowListInfo = False

        'Get the curernt date from server and compare it with our last call date.
        'Then, get the edition details from server.
        mobjLicActivationHelper.LicenseActivation.QueryLicenseServerDateTime(udtServerTimeInfo)
        ' The server's month, day and year are joined with spaces. With Option Strict Off,
        ' assigning that string to a Date triggers an implicit conversion.
        datCurrentDate = udtServerTimeInfo.Month & " " & udtServerTimeInfo.Day & " " & udtServerTimeInfo.Year
        If blnForceUpdate = False Then
            ' Daily gate for non-forced calls. If the stored stamp is day D, the comparison target
            ' is D plus one day, so a server date of D or D+1 exits with False and D+2 goes on to
            ' query. Forced calls skip the gate.
            If datCurrentDate <= DateAdd("d", 1, mdatLastBotflowUpdate) Then
                Exit Function
            End If
        End If
        ' The stamp is updated before the query runs, so a failed query still postpones the next
        ' non-forced attempt by the same gate.
        mdatLastBotflowUpdate = datCurrentDate

        ' The product key identifies the licence. On success the returned array replaces Botflows,
        ' and the count is UBound plus one, so an array with upper bound 4 gives a count of 5.
        If mobjLicActivationHelper.LicenseActivation.QueryBotflows(mobjLicActivationHelper.ProductKey, arrBotflowInfo, lngCode, strServerJSONData) Then
            mobjLicActivationHelper.Botflows = arrBotflowInfo
            mobjLicActivationHelper.BotflowCount = UBound(arrBotflowInfo) + 1
            UpdateBotflowListInfo = True
        Else
            ' Code 34 counts as success with no botflows. The count is set to 0 and True is
            ' returned, while the Botflows array keeps whatever it held before.
            If lngCode = 34 Then
                mobjLicActivationHelper.BotflowCount = 0
                UpdateBotflowListInfo = True
            Else
                UpdateBotflowListInfo = False
            End If
        End If

        On Error Resume Next
        Exit Function

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Updates the version specific data.
    ''' </summary>
    ''' <param name="blnForceUpdate">Server always updates regardless of time. Client updates after 24 hours.</param>
    ''' <returns>Boolean value.</returns>
    Public Function UpdateWebsiteListInfo(Optional ByVal blnForceUpdate As Boolean = False) As Boolean
        '## Version expiration does depend on server's time(UTC time).
        '## Runs multiple times -> Constructor, Active tab -> LoadEdition Event tab.
        Dim arrWebsiteInfo() As modLicenseConstants.WebsiteInfo = Nothing
        ' Filled by the blacklist query further down and stored on the helper only when that query
        ' succeeds.
        Dim blacklistWebsiteInfo As CBlacklistedWebsiteInfos = Nothing
        Dim strServerJSONData As String = String.Empty
        Dim lngCode As Integer = 0
        Dim udtServerTimeInfo As New modLicenseConstants.ServerTimeInfo
        Dim datCurrentDate As Date = Nothing

        On Error GoTo ErrorHandler
        UpdateWebsiteListInfo = False

        'Get the curernt date from server and compare it with our last call date.
        'Then, get the edition details from server.
        mobjLicActivationHelper.LicenseActivation.QueryLicenseServerDateTime(udtServerTimeInfo)
        ' Same server-date gate as UpdateBotflowListInfo, but it uses its own stamp,
        ' mdatLastWebsiteUpdate, so the two lists refresh independently.
        datCurrentDate = udtServerTimeInfo.Month & " " & udtServerTimeInfo.Day & " " & udtServerTimeInfo.Year
        If blnForceUpdate = False Then
            If datCurrentDate <= DateAdd("d", 1, mdatLastWebsiteUpdate) Then
                Exit Function
            End If
        End If
        mdatLastWebsiteUpdate = datCurrentDate

        ' On success the array replaces WebsitesList, and the count is its upper bound plus one.
        If mobjLicActivationHelper.LicenseActivation.QueryWebsites(mobjLicActivationHelper.ProductKey, arrWebsiteInfo, lngCode, strServerJSONData) Then
            mobjLicActivationHelper.WebsitesList = arrWebsiteInfo
            mobjLicActivationHelper.WebsitesListCount = UBound(arrWebsiteInfo) + 1
            UpdateWebsiteListInfo = True
        Else
            ' Code 300 counts as success with an empty list: the count is set to 0 and
            ' WebsitesList is left as it was.
            If lngCode = 300 Then
                mobjLicActivationHelper.WebsitesListCount = 0
                UpdateWebsiteListInfo = True
            Else
                UpdateWebsiteListInfo = False
            End If
        End If

        ' This query uses the edition's product ID rather than the product key. Its result
        ' overwrites the return value set above, so the function's final result depends only on
        ' this query: True on success or code 300, otherwise False.
        If mobjLicActivationHelper.LicenseActivation.QueryBlacklistedWebsites(mobjLicActivationHelper.Edition.ProductID, blacklistWebsiteInfo, lngCode, strServerJSONData) Then
            mobjLicActivationHelper.WebsitesBlackList = blacklistWebsiteInfo
            UpdateWebsiteListInfo = True
        Else
            If lngCode = 300 Then
                UpdateWebsiteListInfo = True
            Else
                UpdateWebsiteListInfo = False
            End If
        End If

        On Error Resume Next
        Exit Function

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Function
#End Region

#Region " Dim and raise WriteLogEntryEvent "
    ''' <summary>
    ''' Forwards the text and the three formatting flags to WriteLogEntry listeners. The session
    ''' writes nothing itself.
    ''' </summary>
    Public Sub WriteDiagLogEntry(strLog As String, Optional blnCopyrightStamp As Boolean = False, Optional blnHeader As Boolean = False, Optional blnBlankLine As Boolean = False)
        On Error GoTo ErrorHandler
        RaiseEvent WriteLogEntry(strLog, blnCopyrightStamp, blnHeader, blnBlankLine)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub
#End Region

#Region " Publish Handlers "

    ''' <summary>
    ''' Finds the licence-server botflow whose signature equals the project's publish hash and
    ''' stores its ID on the publish object, or 0 when none matches. The thread ID is captured only
    ''' for trace output.
    ''' </summary>
    Private Sub Handle_GetCurrentBotflowID()
        Dim intCurrentThreadID As Integer = Thread.CurrentThread.ManagedThreadId        '## Threading.
        ' Declare temp variables
        Dim strCurrentBotflowSig As String = String.Empty
        Dim intBotflowArrayCount As Integer = 0
        Dim blnIsVersionFound As Boolean = False
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, intThreadID:=intCurrentThreadID)
        ' The lookup runs only when the project, its publish data and the licence helper exist and
        ' the hash has visible characters. Otherwise flow goes straight to the post-processing
        ' below.
        If mobjProject Is Nothing OrElse mobjProject.Publish Is Nothing OrElse mobjLicActivationHelper Is Nothing OrElse
                                            String.IsNullOrWhiteSpace(mobjProject.Publish.Hash) Then
        Else
            ' A forced refresh ignores the daily gate, so the match below uses the latest server
            ' list.
            UpdateBotflowListInfo(True)

            ' Before matching, a project not yet marked PublishExists is assumed to need
            ' publishing, and the current ID is reset to 0 so that a failed match leaves 0.
            With mobjProject.Publish
                If .PublishExists = False Then
                    .RequiresPublishing = True
                End If
                .CurrentBotflowID = 0
            End With

            With mobjLicActivationHelper
                For Each udtBotflowInfo As modLicenseConstants.BotflowInfo In .Botflows
                    intBotflowArrayCount += 1
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "[" & intBotflowArrayCount & "] Botflow ID" & udtBotflowInfo.BotflowID &
                                    ", Botflow sig ->" & udtBotflowInfo.Signature & " New sig -> " & mobjProject.Publish.Hash, intThreadID:=intCurrentThreadID)
                    End If
                    ' The comparison is ordinal, so it is case-sensitive and ignores culture. The
                    ' first match wins, and the loop stops there.
                    If String.CompareOrdinal(udtBotflowInfo.Signature, mobjProject.Publish.Hash) = 0 Then
                        With mobjProject.Publish
                            ' Only a project seen for the first time, with PublishExists still
                            ' False, has RequiresPublishing cleared on a match. Otherwise the flag
                            ' keeps its earlier value.
                            If .PublishExists = False Then
                                .RequiresPublishing = False
                            End If
                            .CurrentBotflowID = udtBotflowInfo.BotflowID
                        End With
                        blnIsVersionFound = True
                        Exit For
                    End If
                Next
            End With
        End If

        ' From here errors are skipped silently. For example, if mobjProject is Nothing, the
        ' statements in the With block fail and execution moves on.
        On Error Resume Next

        'Version ID is not found, as version is neither not published nor published.
        With mobjProject.Publish
            ' After the first pass PublishExists stays True, so later calls no longer change
            ' RequiresPublishing in the matching code above.
            If .PublishExists = False Then
                .PublishExists = True
            End If
            ' Example: on a later call, with PublishExists True and RequiresPublishing False, a
            ' missing match raises BotflowUnPublished. On a first call a missing match leaves
            ' RequiresPublishing True, so no event is raised.
            If Not blnIsVersionFound AndAlso Not .RequiresPublishing Then
                RaiseEvent BotflowUnPublished(False, False)
            End If
        End With

        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Current Botflow Signature -> " & mobjProject.Publish.Hash &
                    "Current Botflow ID -> " & mobjProject.Publish.CurrentBotflowID.ToString, intThreadID:=intCurrentThreadID)
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, intThreadID:=intCurrentThreadID)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub
#End Region

#Region " Custom Actions & CPs "
    ''' <summary>
    ''' Refreshes the display names of every action and action group from their language keys
    ''' through Lang. Both collections must already be loaded.
    ''' </summary>
    Private Sub TranslateActionAndGroupNames()
        Dim objActionDefEnum As IEnumerator
        Dim objActionDef As CActionDef
        Dim objActionGroupDefEnum As IEnumerator
        Dim objActionGroupDef As CActionGroupDef

        On Error GoTo ErrorHandler

        ' Translate all action names.

        objActionDefEnum = mobjActionDefs.GetEnumerator
        While objActionDefEnum.MoveNext
            objActionDef = objActionDefEnum.Current
            objActionDef.ActionName = Lang(objActionDef.ActionNameLangKey)
        End While
        ' The enumerators come from the non-generic GetEnumerator, so they are disposed only if
        ' they implement IDisposable.
        If TypeOf objActionDefEnum Is IDisposable Then CType(objActionDefEnum, IDisposable).Dispose()

        ' Translate all group names.

        objActionGroupDefEnum = mobjActionGroupDefs.GetEnumerator
        While objActionGroupDefEnum.MoveNext
            objActionGroupDef = objActionGroupDefEnum.Current
            objActionGroupDef.GroupName = Lang(objActionGroupDef.GroupNameLangKey)
        End While
        If TypeOf objActionGroupDefEnum Is IDisposable Then CType(objActionGroupDefEnum, IDisposable).Dispose()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        ' Unlike the other handlers here, this one prints the error without a trace entry. Resume
        ' Next then moves on to the next definition.
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub
#End Region

#Region " Bot Errors "

    ''' <summary>
    ''' Converts the error recorded in the run settings into a bot run-state detail. It returns True
    ''' only when an error was actually recorded and mapped.
    ''' </summary>
    Private Function ResolveBotError() As Boolean

        On Error GoTo ErrorHandler
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            End If
        End If

        ' Set the default return value.
        ResolveBotError = False

        ' If the run, its settings or the error object is missing, the function returns False with
        ' a forced trace message and leaves the bot run state alone.
        If mobjRun Is Nothing OrElse mobjRun.RunSettings Is Nothing OrElse mobjRun.RunSettings.Error_Action Is Nothing Then
            If mobjDiag Is Nothing Then
            Else
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "mobjRun, RunSettings or the Error object is NOTHING!", blnForceShow:=True)
                End If
            End If
        Else
            With mobjRun.RunSettings.Error_Action
                'Always put some required information into the run state.
                If .ErrorOccurred = False Then
                    If mobjDiag Is Nothing Then
                    Else
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "No ERROR to Resolve!", blnForceShow:=True)
                        End If
                    End If
                Else
                    ' Window-not-visible and application-browser errors both become
                    ' window-not-found. Object-not-found becomes a recognition error, warning and
                    ' user-terminated flags keep their own details, and any other type, including
                    ' unlisted ones, becomes error-occurred.
                    Select Case .ActionErrorType
                        Case genmActionErrorType.aetAppWindowNotVisibleError
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botWindowNotFoundError
                        Case genmActionErrorType.aetBrowserObjectRecognitionError
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botErrorOccurred
                        Case genmActionErrorType.aetAppBrowserError
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botWindowNotFoundError
                        Case genmActionErrorType.aetAppObjectNotFoundError
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botRecognitionError
                        Case genmActionErrorType.aetFlagErrorOccurred
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botErrorOccurred
                        Case genmActionErrorType.aetFlagWarningOccurred
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botWarningOccurred
                        Case genmActionErrorType.aetFlagUserTerminated
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botUserInterrupted
                        Case Else
                            mobjBotRunState.BotRunState_Detail = genmBotRunState_Detail.botErrorOccurred
                    End Select

                    ' Set the return value.
                    ResolveBotError = True
                End If
            End With
        End If

        ' The exit trace is written on every path, including after the handler resumes, because
        ' errors past this point are ignored.
        On Error Resume Next
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Function
ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Function

#End Region

#Region " Handles {User Events} "
    ''' <summary>
    ''' Passes the command string from the command-line object to CommandEvent listeners without
    ''' changing it.
    ''' </summary>
    Private Sub mobjCommandLine_CommandEvent(ByVal strCommand As String) Handles mobjCommandLine.CommandEvent
        On Error GoTo ErrorHandler
        RaiseEvent CommandEvent(strCommand)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' A project the command line names is opened by the interface on its own thread.
    ''' </summary>
    Private Sub mobjCommandLine_OpenProjectLocation(ByVal strProjectLocation As String) Handles mobjCommandLine.OpenProjectLocation
        ' Has no error handler, so an exception from a listener goes back to the command-line
        ' object. The first argument is passed empty, and the location text is passed through as
        ' given.
        RaiseEvent OpenProjectLocationOnMainThread("", strProjectLocation)
    End Sub

    ''' <summary>
    ''' The message and title are ByRef, so any change SessionError makes to them reaches the
    ''' command-line object that raised the event.
    ''' </summary>
    Private Sub mobjCommandLine_FTError(ByRef strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer) Handles mobjCommandLine.FTError
        On Error GoTo ErrorHandler
        ' Call the core method to raise the error.
        SessionError(strMsg, strMsgTitle, intErrNum, intFlags)
        Exit Sub
ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the notification text to SessionNotify. Because it is ByRef, any change made there
    ''' also reaches the command-line object.
    ''' </summary>
    Private Sub mobjCommandLine_FTNotify(ByRef strMsg As String) Handles mobjCommandLine.FTNotify
        On Error GoTo ErrorHandler
        ' Call the core method to log the notification.
        SessionNotify(strMsg)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' The response is ByRef, so the answer chosen by the interface's FTQuery handler goes back to
    ''' the command-line object. The default button is passed in by value only.
    ''' </summary>
    Private Sub mobjCommandLine_FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As genmMsgBoxResult, ByVal btnDefault As genmMsgBoxResult) Handles mobjCommandLine.FTQuery
        On Error GoTo ErrorHandler
        ' Pass this event up to the interface.
        RaiseEvent FTQuery(strMsg, strMsgTitle, btnResponse, btnDefault)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends the command-line request through the public TerminateSession, so it takes the same
    ''' SessionTerminate event path as a direct call.
    ''' </summary>
    Private Sub mobjCommandLine_TerminateSession(ByVal blnPromptForDirtySave As Boolean, ByVal blnAutoSave As Boolean) Handles mobjCommandLine.TerminateSession
        On Error GoTo ErrorHandler
        TerminateSession(blnPromptForDirtySave, blnAutoSave)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Assumes the run object exists. If it is Nothing, the call fails and the handler reports the
    ''' error.
    ''' </summary>
    Private Sub mobjCommandLine_UpdateRunMode() Handles mobjCommandLine.UpdateRunMode
        On Error GoTo ErrorHandler
        mobjRun.UpdateRunMode()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passes both flags straight to the run object, which runs the project.
    ''' </summary>
    Private Sub mobjCommandLine_RunScriptProject(ByVal blnShowFinishedMessage As Boolean, ByVal blnAutoSave As Boolean) Handles mobjCommandLine.RunScriptProject
        On Error GoTo ErrorHandler
        mobjRun.RunScriptProject(blnShowFinishedMessage, blnAutoSave)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next

    End Sub

    ''' <summary>
    ''' Lets the core object use the token engine. The result goes back through the ByRef argument,
    ''' with the second parameter omitted and the third set to False.
    ''' </summary>
    Private Sub mobjCore_TranslateEntireStringEvent(ByVal strStringToTranslate As String, ByRef strResult As String) Handles mobjCore.TranslateEntireStringEvent
        On Error GoTo ErrorHandler

        ' Translate the entire string!
        strResult = mobjEngine_Tokens.TranslateEntireString(strStringToTranslate,, False)
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' The token engine fills in the raw token, its value, start index and length through ByRef.
    ''' Its Boolean result becomes blnResult for the core object that raised the event.
    ''' </summary>
    Private Sub mobjCore_TranslateNextTokenOnlyEvent(ByVal strStringToTranslate As String, ByRef strRawToken As String, ByRef strTokenValue As String, ByRef intTokenStartIndex As Integer, ByRef intTokenLength As Integer, ByRef blnResult As Boolean) Handles mobjCore.TranslateNextTokenOnlyEvent
        On Error GoTo ErrorHandler

        ' Translate the next token in the string.
        blnResult = mobjEngine_Tokens.TranslateNextTokenOnly(strStringToTranslate, strRawToken, strTokenValue, intTokenStartIndex, intTokenLength)
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' The added credential is not used. The view refresh runs for any addition.
    ''' </summary>
    Private Sub mobjCredentials_CredentialAdded(ByVal objCredential As CCredential) Handles mobjCredentials.CredentialAdded
        On Error GoTo ErrorHandler
        ' Now refresh the current view (if it is the workstation view, because the new credential will be shown.
        UpdateView(genmViewCenterView.vk_Workstation)
        RefreshCurrentView()
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Action references are renamed first so that the refreshed view shows the new name. Both
    ''' steps run even if the current view is not the workstation view.
    ''' </summary>
    Private Sub mobjCredentials_CredentialChanged(ByVal objCredential As CCredential, ByVal strName As String) Handles mobjCredentials.CredentialChanged
        On Error GoTo ErrorHandler
        ' Change the credential name everywhere it exists in the actions.
        mobjProject.UpdateCredentialNameInAllActions(objCredential, strName)

        ' Now refresh the current view (if it is the workstation view, because the new credential will be shown.
        UpdateView(genmViewCenterView.vk_Workstation)
        RefreshCurrentView()
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErr As Integer = Err.Number, strErr As String = Err.Description
        If mobjDiag Is Nothing Then
        Else
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod, lngErr, strErr)
        Resume Next
    End Sub
#End Region


End Class
