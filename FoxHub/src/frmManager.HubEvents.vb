' Handles events that reach the manager form from the hub listener, the diagnostics object, the
' licence and startup helpers, the navigation bar, child forms and the queue-item collection. Hub
' bot requests arrive as an object array whose element 0 is the caller's version string and
' element 1 a bot ID or computer name. Each one is answered through e.Response with a two-element
' array: this executable's version string, then the result. Diagnostics events switch toolbar and
' popup-menu visibility and open the trace log viewer. Queue-item events are marshalled onto the
' form's UI thread before their handlers run.
Option Explicit On
Option Strict On

Imports FOXControls
Imports FOXClientLicense
Imports ValleMex
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports FOXSession
Imports DraroRa
Imports FOXThemes
Imports System.Runtime.InteropServices

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region "Constants"

#End Region

#Region "Member variables"

#End Region

#Region "Controls"
#End Region

#Region "Events"
    ''' <summary>
    ''' Answers one hub transaction, picked by e.TransactionType; a type with no Case here leaves
    ''' e.Response as the listener set it. The thread ID is captured once so every trace line from
    ''' this call can be matched to the thread that raised the event. Any exception falls to the
    ''' Catch, which logs it and shows it through MyPrintErr; no response is assigned in that path.
    ''' </summary>
    Private Sub mobjHubListener_BotEvent(sender As Object, e As HubEventArgs) Handles mobjHubListener.BotEvent
        Dim intCurrentThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim objParameters As Object()
        Dim arrResponse() As Object = Nothing
        Try
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, , intCurrentThreadId)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Transaction Type ->" & e.TransactionType.ToString, 0, , False, , , , intCurrentThreadId)
                End If
            End If


            ' Every Case reads objParameters(0) as a version string and objParameters(1) as its
            ' key, then replies with the same shape: element 0 the exe version, element 1 the
            ' outcome.
            Select Case e.TransactionType
                Case genmHubTransactionEventType.ClientRequest_ResumeClient

                    ' DirectCast needs e.Parameters to really be an Object array; any other type
                    ' throws InvalidCastException and goes to the Catch.
                    objParameters = DirectCast(e.Parameters, Object())

                    Dim objBotVersion As CVersion = Nothing
                    Dim intBotId As Integer = -1
                    Dim blnResumerSuccess As Boolean = True

                    Dim objDelegate As ResumeBotDelegate
                    ' The caller's version is parsed only so it can be traced; no branch here
                    ' depends on it.
                    objBotVersion = New CVersion(CStr(objParameters(0)))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BotVersion(" & objBotVersion.GetVersionAsString & ")", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    ' CInt throws if element 1 cannot be converted to an Integer, which sends
                    ' control to the Catch before any resume is queued.
                    intBotId = CInt(objParameters(1))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bot ID: """ & intBotId.ToString & """", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    ' BeginInvoke runs ResumeRunningBot on a thread-pool thread and returns at
                    ' once, so the hub gets its reply without waiting for the resume.
                    ' blnResumerSuccess is never changed, so the reply reports True even if the
                    ' resume later fails.
                    objDelegate = New ResumeBotDelegate(AddressOf ResumeRunningBot)
                    objDelegate.BeginInvoke(intBotId, Nothing, Nothing)

                    ' ReDim arrResponse(1) makes a two-element array (indexes 0 and 1), which is
                    ' the reply shape every Case uses.
                    ReDim arrResponse(1)

                    arrResponse(0) = Me.mobjSession.SessionSettings.GetExeVersionAsString
                    arrResponse(1) = blnResumerSuccess

                    e.Response = arrResponse

                ' Pause mirrors Resume: PauseRunningBot is queued asynchronously and the reply
                ' reports True at once, whatever the pause later does.
                Case genmHubTransactionEventType.ClientRequest_PauseClient
                    objParameters = DirectCast(e.Parameters, Object())

                    Dim objBotVersion As CVersion = Nothing
                    Dim intBotId As Integer = -1
                    Dim blnPauseSuccess As Boolean = True
                    Dim objDelegate As PauseBotDelegate
                    objBotVersion = New CVersion(CStr(objParameters(0)))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BotVersion(" & objBotVersion.GetVersionAsString & ")", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    intBotId = CInt(objParameters(1))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bot ID: """ & intBotId.ToString & """", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    ' No result is collected from this asynchronous call; any outcome of
                    ' PauseRunningBot stays on its own thread.
                    objDelegate = New PauseBotDelegate(AddressOf PauseRunningBot)
                    objDelegate.BeginInvoke(intBotId, Nothing, Nothing)

                    ReDim arrResponse(1)

                    arrResponse(0) = Me.mobjSession.SessionSettings.GetExeVersionAsString
                    arrResponse(1) = blnPauseSuccess
                    e.Response = arrResponse

                ' Start does no starting work of its own here. It looks up the bot, probes its
                ' machine's service, sets the bot's run state from the probe and refreshes both
                ' views. The reply is False only when the ID matches no bot.
                Case genmHubTransactionEventType.ClientRequest_StartClient
                    objParameters = DirectCast(e.Parameters, Object())

                    Dim objBotVersion As CVersion = Nothing
                    Dim intBotId As Integer = -1
                    Dim blnStartSuccess As Boolean = True

                    Dim objBot As CBot
                    Dim objMsg As Object
                    objBotVersion = New CVersion(CStr(objParameters(0)))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BotVersion(" & objBotVersion.GetVersionAsString & ")", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    intBotId = CInt(objParameters(1))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bot ID: """ & intBotId.ToString & """", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If
                    ' mobjBots.Bot is expected to give Nothing for an unknown ID; the two checks
                    ' on objBot below depend on that.
                    objBot = mobjBots.Bot(intBotId)

                    If (objBot IsNot Nothing) Then
                        ' objMsg is sent as the out value for the service call. The probe counts
                        ' as alive only if SendMsgToSvc returns True and objMsg afterwards
                        ' converts to True. For example, a call that returns True while objMsg
                        ' comes back False still marks the bot Disconnected.
                        objMsg = New Object
                        If (mobjDiag IsNot Nothing) Then
                            If (mobjDiag.IsTraceOn = True) Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> SendMsgToSvc(" & objBot.BotComputerName & ", ServerRequest_CheckServiceAlive)", 0, , False, , , , -1)
                            End If
                        End If
                        ' AndAlso keeps CBool(objMsg) from being evaluated when the send fails, so
                        ' the content of objMsg is only read after a successful call.
                        If (Me.mobjServiceClient.SendMsgToSvc(objBot.BotComputerName, genmServiceTransactionEventType.ClientRequest_CheckServiceAlive, objMsg, Nothing) AndAlso CBool(objMsg) = True) Then
                            objBot.BotRunState = genmBotRunState.Connected
                            objBot.BotRunState_Detail = genmBotRunState_Detail.Connected_Idle
                        Else
                            ' Any failed probe, whether the send failed or the reply was False, is
                            ' recorded as the service not running. Only this path writes the
                            ' OFFLINE trace line.
                            objBot.BotRunState = genmBotRunState.Disconnected
                            objBot.BotRunState_Detail = genmBotRunState_Detail.Disconnected_ServiceNotRunning
                            If (mobjDiag IsNot Nothing) Then
                                If (mobjDiag.IsTraceOn = True) Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> SendMsgToSvc(" & objBot.BotComputerName & ", ServerRequest_CheckServiceAlive) -> Returned False -> Machine is OFFLINE", 0, , False, , , , -1)
                                End If
                            End If
                        End If

                    End If

                    ' The views are refreshed only after the run state above has been set, so the
                    ' bot grid and the owner queue item's row show the new state.
                    If (objBot IsNot Nothing) Then
                        ucBotView_FTMgr1.UpdateGrid(False, -1)
                        ' The running view is refreshed by the bot's owning queue item, so this
                        ' line reads objBot.OwnerQueueItem as well as the bot.
                        Me.ucRunningView_FTMgr1.RefreshQueueItem(objBot.OwnerQueueItem.QueueItemID)
                    Else
                        blnStartSuccess = False
                    End If


                    ReDim arrResponse(1)

                    arrResponse(0) = Me.mobjSession.SessionSettings.GetExeVersionAsString
                    arrResponse(1) = blnStartSuccess
                    e.Response = arrResponse

                ' Maps a machine name to a bot ID. intRefID starts at the Integer default of 0, so
                ' a name with no match returns 0 rather than an error.
                Case genmHubTransactionEventType.ServerRequest_GetBotRefIDByComputerName
                    objParameters = DirectCast(e.Parameters, Object())

                    Dim objBotVersion As CVersion = Nothing
                    Dim strComputerName As String = String.Empty
                    Dim intRefID As Integer

                    objBotVersion = New CVersion(CStr(objParameters(0)))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "BotVersion(" & objBotVersion.GetVersionAsString & ")", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    strComputerName = CStr(objParameters(1))
                    If (mobjDiag IsNot Nothing) Then
                        If (mobjDiag.IsTraceOn = True) Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bot Machine Name: """ & strComputerName & """", 0, , False, , , , intCurrentThreadId)
                        End If
                    End If

                    ' Every bot is checked and the loop never exits early, so when more than one
                    ' bot has the name, the last one in mobjBots.Values wins. ToLower on both
                    ' sides makes the match case-insensitive, e.g. "PC01" matches "pc01".
                    For Each objBot As CBot In mobjBots.Values
                        If (objBot.BotComputerName.ToLower = strComputerName.ToLower) Then
                            intRefID = objBot.BotID
                        End If
                    Next

                    ReDim arrResponse(1)

                    arrResponse(0) = Me.mobjSession.SessionSettings.GetExeVersionAsString
                    arrResponse(1) = intRefID
                    e.Response = arrResponse

            End Select

        Catch ex As Exception
            ' Err.Number and Err.Description are read at once, while the caught exception still
            ' fills the Err object, so the trace and the message box report the same values.
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
                End If
            End If

            'NOTE: Set suppress mesessage = false
            ' otherwise we get the msgbox twice
            mblnSuppressMessages = False
            ' The session's suppression flag is reset together with the form's, so MyPrintErr
            ' shows this error and it is not hidden by a flag left set earlier.
            mobjSession.SuppressMessages = False

            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the diagnostics toolbar and the detail popup menus for the new mode. User mode
    ''' shows only the START and CLOSE items, Dev mode shows all items and the detail menus, and any
    ''' other mode hides the toolbar. Errors are shown and then skipped with Resume Next, so one
    ''' failing menu item does not stop the rest of the update.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
        Dim blnAddMgrDeskTop As Boolean = False
        On Error GoTo HandleError

        ' The toolbar is enabled and made visible before its items are changed; its final state is
        ' set from blnAddMgrDeskTop after the Select.
        With Me.tbrDiag
            .Enabled = True
            .Visible = True
        End With

        Select Case venmDiagToolsMode
            Case genmDiagToolsMode.UserMode
                For Each objMnu As CToolbarItem In Me.tbrDiag.MenuItems
                    With objMnu
                        ' Items are picked by their string Key; any key other than START or CLOSE
                        ' is hidden in user mode.
                        Select Case .Key
                            Case "START", "CLOSE"
                                .Visible = True
                            Case Else
                                .Visible = False
                        End Select
                    End With
                Next

                Me.AdjustDiagTools()

                blnAddMgrDeskTop = True

            Case genmDiagToolsMode.DevMode
                For Each objMnu As CToolbarItem In Me.tbrDiag.MenuItems
                    With objMnu
                        .Visible = True
                    End With
                Next


                ' LockSessionDependentDiagTools gets False while startup has not reached
                ' AppStartup_Ended and True once it has, so Dev mode's tools follow the startup
                ' progress.
                If mvenmStartupStep <> genmManagerStartupStep.AppStartup_Ended Then
                    LockSessionDependentDiagTools(False)
                Else
                    LockSessionDependentDiagTools(True)
                End If

                blnAddMgrDeskTop = True

            Case Else
                blnAddMgrDeskTop = False

        End Select

        ' A mode outside User and Dev leaves blnAddMgrDeskTop False and hides and disables the
        ' whole toolbar.
        With Me.tbrDiag
            .Enabled = blnAddMgrDeskTop
            .Visible = blnAddMgrDeskTop
        End With

        ' The resize handler is called directly, with no event args, so the layout is worked out
        ' again after the toolbar may have appeared or gone.
        Me.frmManager_Resize(Me, Nothing)

        Dim blnEnabledMgrAndSessMnu As Boolean

        ' The detail menus and their dividers are shown and enabled only in Dev mode; in every
        ' other mode they are hidden and disabled.
        If venmDiagToolsMode = genmDiagToolsMode.DevMode Then
            blnEnabledMgrAndSessMnu = True
        Else
            blnEnabledMgrAndSessMnu = False
        End If

        If venmDiagToolsMode = genmDiagToolsMode.DevMode Then
            blnEnabledMgrAndSessMnu = True
        Else
            blnEnabledMgrAndSessMnu = False
        End If

        ' Each menu item is looked up by key and changed only if MenuItem returns an object, so a
        ' key with no matching item is skipped without an error.
        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_BOTS_DETAILSDIV) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_BOTS_DETAILSDIV)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_BOTS_DETAILS) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_BOTS_DETAILS)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_JOBS_DETAILSDIV) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_JOBS_DETAILSDIV)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_JOBS_DETAILS) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_JOBS_DETAILS)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILS) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILS)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If


        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If

        If Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV) IsNot Nothing Then
            With Me.tbrMain.MenuItem(frmManager.mstrPOPUPMENU_SCHEDULEITEMS_DETAILSDIV)
                .Enabled = blnEnabledMgrAndSessMnu
                .Visible = blnEnabledMgrAndSessMnu
            End With
        End If


        ' On Error Resume Next here stops a later error from jumping back into HandleError once
        ' the normal path has finished.
        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        ' Resume Next goes on with the statement after the one that failed, so the rest of the
        ' toolbar and menu updates still run.
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the trace log viewer as a modal dialog only when the diagnostics object holds at least
    ''' one trace item; with none, nothing opens.
    ''' </summary>
    Private Sub mobjDiag_DisplayTraceLog(ByRef objDiagnostics As CDiag) Handles mobjDiag.DisplayTraceLog
        On Error GoTo HandleError

        Dim objLogViewer As frmDiag_LogViewer = Nothing

        If Me.mobjDiag.TraceItems.Count = 0 Then
        Else
            objLogViewer = New frmDiag_LogViewer

            With objLogViewer
                .ControlCore = Me.mobjSession
                ' ShowDialog blocks until the user closes the viewer, so the cleanup below runs
                ' only after that.
                .ShowDialog()
            End With
        End If

        ' The cleanup also runs when an error is resumed from HandleError, because Resume Next
        ' drops back into this code; On Error Resume Next keeps a failing Close from looping into
        ' the handler.
        On Error Resume Next
        If objLogViewer IsNot Nothing Then
            objLogViewer.Close()
            objLogViewer = Nothing
        End If

        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the diagnostics request for header information on to InsertDiagHeader; a failure is
    ''' traced, if tracing is on, and then shown.
    ''' </summary>
    Private Sub mobjDiag_InsertDiagHeaderInfo() Handles mobjDiag.InsertDiagHeaderInfo
        On Error GoTo HandleError

        Me.InsertDiagHeader()

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag IsNot Nothing) Then
            If (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Starting a trace and stopping one are both handled by AdjustDiagTools, so the toolbar is
    ''' made to match the new trace state either way.
    ''' </summary>
    Private Sub mobjDiag_StartDiagnosticTrace() Handles mobjDiag.StartDiagnosticTrace
        On Error GoTo HandleError

        Me.AdjustDiagTools()

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    Private Sub mobjDiag_StopDiagnosticTrace() Handles mobjDiag.StopDiagnosticTrace
        On Error GoTo HandleError

        Me.AdjustDiagTools()

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' The order matters: the chosen level is applied first, then the activation message controls
    ''' are removed from the panel, and only then is the final startup step run.
    ''' </summary>
    Private Sub mobjStartupMsg_SelectExperienceLevel_ExperienceLevelSelected(venmExperienceLevel As FOXEnum.genmExperienceLevel) Handles mobjStartupMsg_SelectExperienceLevel.ExperienceLevelSelected
        On Error GoTo HandleError

        ApplyExperienceLevel(venmExperienceLevel)

        Me.pnlActivationMessages.Controls.Clear()
        DoStartupStep_FinalStep()

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Sets history logging from the edition's AllowHistoryLogging feature: only a value of Allowed
    ''' turns it on, and any other value turns it off. When the session starter has no history
    ''' logger, nothing is changed.
    ''' </summary>
    Private Sub mobjLicenseActivationHelper_AftObtainingEditionInfo(objEdition As CEdition) Handles mobjLicenseActivationHelper.AftObtainingEditionInfo
        On Error GoTo HandleError

        If (mobjSessionStarter.HistoryLogger IsNot Nothing) Then
            ' The feature value is cast to genmFeaturePermissionType1; if the feature is missing
            ' or the cast fails, HandleError reports it and Resume Next goes on, so the flag keeps
            ' its earlier value.
            If DirectCast(objEdition.Features.ItemByFeatureID(genmFeatureID.c_ManagerHistory_AllowHistoryLogging).Value, genmFeaturePermissionType1) = genmFeaturePermissionType1.Allowed Then
                mobjSessionStarter.HistoryLogger.IsHistoryLoggingAllowed = True
            Else
                mobjSessionStarter.HistoryLogger.IsHistoryLoggingAllowed = False
            End If
        End If

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag IsNot Nothing) Then
            If (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Drops the form's reference to the live diagnostics window once that window closes, so the
    ''' field no longer points at a closed form.
    ''' </summary>
    Private Sub mobjLiveDiagForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles mobjLiveDiagForm.FormClosed
        On Error GoTo HandleError

        If Not mobjLiveDiagForm Is Nothing Then
            mobjLiveDiagForm = Nothing
        End If

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag IsNot Nothing) Then
            If (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Navigation clicks arrive as a genmMgrView key and all the work is done in
    ''' HandleMainNavBar_Click; errors are traced and shown here.
    ''' </summary>
    Private Sub ucMainNavBar1_ButtonClicked(venmKey As genmMgrView) Handles ucMainNavBar1.ButtonClicked_EnumKey
        On Error GoTo HandleError

        Call HandleMainNavBar_Click(venmKey)

        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag IsNot Nothing) Then
            If (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Same pattern as the live diagnostics form: the field is cleared when the notification form
    ''' closes.
    ''' </summary>
    Private Sub mobjNotifyForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles mobjNotifyForm.FormClosed
        On Error GoTo HandleError

        If Not Me.mobjNotifyForm Is Nothing Then
            Me.mobjNotifyForm = Nothing
        End If


        On Error Resume Next
        Exit Sub
HandleError:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag IsNot Nothing) Then
            If (mobjDiag.IsTraceOn = True) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, , -1)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Can be raised off the UI thread, so the work is moved to the form's thread before
    ''' HandleQueueItemCompletedRecord touches any controls. Me.Invoke is synchronous, so the
    ''' raising thread waits until the handler has finished. Exceptions are only written to the
    ''' trace and never shown to the user.
    ''' </summary>
    Private Sub mobjQueueItems_QueueItemCompletedRecord(ByVal sender As Object, ByVal objQueueItem As CQueueItem) Handles mobjQueueItems.QueueItemCompletedRecord
        Dim intCurrentThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim udtHandleQueueItemCompletedRecord As Action(Of CQueueItem)
        ' objSyncLock is a new local object on each call, so the SyncLock below only covers this
        ' call.
        Dim objSyncLock As New Object
        Try
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, , , intCurrentThreadId)
                End If
            End If

            SyncLock objSyncLock
                ' InvokeRequired is True when the caller is not on the thread that created the
                ' form; in that case the handler is wrapped in an Action(Of CQueueItem) and run
                ' through Invoke.
                If (Me.InvokeRequired) Then
                    udtHandleQueueItemCompletedRecord = New Action(Of CQueueItem)(AddressOf HandleQueueItemCompletedRecord)
                    Me.Invoke(udtHandleQueueItemCompletedRecord, objQueueItem)
                Else
                    Call HandleQueueItemCompletedRecord(objQueueItem)

                End If
            End SyncLock
        Catch ex As Exception
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error = '" & ex.ToString & "'", , , , , , , -1)
                End If
            End If
        Finally
            ' The Finally releases the locals and writes the exit trace whether the handler
            ' succeeded or threw.
            udtHandleQueueItemCompletedRecord = Nothing
            objSyncLock = Nothing
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, , , intCurrentThreadId)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Works like the completed-record handler above: HandleQueueItemRemoved always runs on the
    ''' form's thread, the raising thread waits for it through Invoke, and failures are only traced.
    ''' </summary>
    Private Sub mobjQueueItems_QueueItemRemoved(ByVal sender As Object, ByVal objQueueItem As CQueueItem) Handles mobjQueueItems.QueueItemRemoved
        Dim intCurrentThreadId As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim udtHandleQueueItemRemoved As Action(Of CQueueItem)
        Dim objSyncLock As New Object
        Try
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, , , intCurrentThreadId)
                End If
            End If

            SyncLock objSyncLock
                ' When the event is already on the UI thread, HandleQueueItemRemoved is called
                ' directly, because Invoke from that thread is not needed.
                If (Me.InvokeRequired) Then
                    udtHandleQueueItemRemoved = New Action(Of CQueueItem)(AddressOf HandleQueueItemRemoved)
                    Me.Invoke(udtHandleQueueItemRemoved, objQueueItem)
                Else
                    Call HandleQueueItemRemoved(objQueueItem)

                End If
            End SyncLock
        Catch ex As Exception
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error = '" & ex.ToString & "'", , , , , , , -1)
                End If
            End If
        Finally
            ' Exit tracing runs here so that every traced enter gets a matching exit, even after
            ' an exception.
            udtHandleQueueItemRemoved = Nothing
            objSyncLock = Nothing
            If (mobjDiag IsNot Nothing) Then
                If (mobjDiag.IsTraceOn = True) Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, , , intCurrentThreadId)
                End If
            End If
        End Try
    End Sub

#End Region


End Class
