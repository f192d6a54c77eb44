' Switches the manager form between its content views: it shows and enables panels and user
' controls by comparing each one against the form-level view field mvenmCurrentMgrView, hides the
' activation-message and splash panels, and asks the chosen view control to reload. Each
' SwitchView_ method follows the same path. It reads the view field but never sets it, toggles the
' controls, calls SwitchView_Toolbar to restyle the DASHBOARD toolbar entry for the current
' startup step, and then calls the view's Update method. Callers must store the target view in
' mvenmCurrentMgrView before calling the matching method. Runtime errors are traced through
' mobjDiag when tracing is on, printed with MyPrintErr, and execution resumes at the next
' statement.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Windows
Imports FOXCollection
Imports ValleMex
Imports FOXConstants
Imports FOXControls
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXImapAPI
Imports FOXLanguage
Imports FOXSession
Imports GalvaTor
Imports MibeVik
Imports FOXTechFTP
Imports IxsaZo
Imports FOXTechPDF
Imports DraroRa
Imports LandeZa
Imports FOXThemes
Imports FOXTimer
Imports FOXHubAlerts
Imports FoxHubAPI

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    'The Diag Object

    'Theme Object

    Private Sub SwitchView_Bots()
        ' Shows the bot list. pnlMain and ucBotView_FTMgr1 become visible only when
        ' mvenmCurrentMgrView already equals mgrViewBots. If the field still holds another view,
        ' pnlMain stays hidden and that other view's control is shown instead, yet UpdateBotView
        ' still runs. Any runtime error jumps to PROC_ERR, which logs it and resumes after the
        ' failing statement, so one failing control does not stop the rest from being toggled.
        On Error GoTo PROC_ERR

        ' pnlMaster hosts the content views, so it is turned on regardless of which view is
        ' selected.
        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        ' The activation and splash panels are hidden and disabled unconditionally whenever any of
        ' these content views is switched to.
        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        ' Each remaining block sets Enabled and Visible from the same comparison, so a control is
        ' either shown and usable or hidden and inert. Example: with mvenmCurrentMgrView =
        ' mgrViewBots, this gives False for pnlDashboard and True for pnlMain and
        ' ucBotView_FTMgr1.
        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        ' All view controls are toggled here, not just the bot view, so whichever view was showing
        ' before is hidden by the same pass.
        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTrigger)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTrigger)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        ' The toolbar is restyled before the view reloads. A view not listed in the first Case of
        ' SwitchView_Toolbar would only log an unexpected-view message there.
        SwitchView_Toolbar(genmMgrView.mgrViewBots)
        ' UpdateBotView runs even when the comparisons above left ucBotView_FTMgr1 hidden.
        ucBotView_FTMgr1.UpdateBotView()

        ' This is the success path. Exit Sub keeps control from falling through into the PROC_ERR
        ' block below.
        On Error Resume Next
        Exit Sub

        PROC_ERR:
        ' Err is copied into locals first, because the logging calls that follow may change the
        ' Err object.
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            ' Tracing is skipped when mobjDiag is Nothing or tracing is off, but MyPrintErr runs
            ' either way, so the error is always reported at least once.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            ' Resume Next returns to the statement after the one that raised the error, so the
            ' remaining Enabled and Visible assignments and the Update call still execute.
            Resume Next
    End Sub

    Private Sub SwitchView_Credential()
        ' Same sequence as SwitchView_Bots, keyed to mgrViewCredentials. pnlMain and
        ' ucCredentialView_FTMgr1 are shown only when mvenmCurrentMgrView already holds that
        ' value, and UpdateCredentialView is called afterwards in every case.
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        ' pnlMain follows the view this method targets, so it stays hidden if the view field was
        ' not set to mgrViewCredentials first.
        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTrigger)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTrigger)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        ' As in the sibling methods, the toolbar is restyled before the credential view reloads
        ' its contents.
        SwitchView_Toolbar(genmMgrView.mgrViewCredentials)
        ucCredentialView_FTMgr1.UpdateCredentialView()

        On Error Resume Next
        Exit Sub

        ' This is the shared handler pattern: log through mobjDiag when tracing is on, print with
        ' MyPrintErr, then resume after the failing statement.
        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub

    Private Sub SwitchView_History()
        ' Targets mgrViewHistory, with pnlMain and ucHistoryView_FTMgr1 tied to that value.
        ' Example: when mvenmCurrentMgrView = mgrViewHistory, every other comparison in this
        ' method evaluates to False, so the dashboard, running, tracking, bot, credential, job,
        ' schedule, trigger and queue-item controls end hidden and disabled.
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        ' pnlMain is shown here only for mgrViewHistory. Any other stored view hides it, even
        ' though the history view is still asked to update.
        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        SwitchView_Toolbar(genmMgrView.mgrViewHistory)
        ' UpdateHistoryView is the last step, so visibility has already been applied when the
        ' history control reloads.
        ucHistoryView_FTMgr1.UpdateHistoryView()

        On Error Resume Next
        Exit Sub

        ' On error the failure is logged and printed, and execution resumes so the switch finishes
        ' as far as it can.
        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub

    Private Sub SwitchView_Jobs()
        ' Targets mgrViewJobs with the same steps: fixed panels first, then every control compared
        ' against mvenmCurrentMgrView, then the toolbar, then UpdateJobView.
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        ' pnlMain is visible only when the stored view is mgrViewJobs, matching ucJobView_FTMgr1
        ' below.
        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        SwitchView_Toolbar(genmMgrView.mgrViewJobs)
        ' The job view reloads after the toolbar has been restyled, whether or not it ended up
        ' visible.
        ucJobView_FTMgr1.UpdateJobView()

        On Error Resume Next
        Exit Sub

        ' The handler records the error and resumes, so a failed assignment leaves later controls
        ' still updated.
        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub

    Private Sub SwitchView_Running()
        ' Targets mgrViewRunning. Unlike the other switch methods, it also repaints tbrMain
        ' between the toolbar restyle and UpdateRunningView.
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        ' Here pnlMain and ucRunningView_FTMgr1 share the same condition, so both appear together
        ' only when the view field is mgrViewRunning.
        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        ' SwitchView_Toolbar only changes properties on the DASHBOARD item. The Refresh on the
        ' next line makes those changes draw immediately.
        SwitchView_Toolbar(genmMgrView.mgrViewRunning)
        ' Refresh forces tbrMain to redraw right away with the styling just applied, before
        ' UpdateRunningView does its work.
        tbrMain.Refresh()
        ucRunningView_FTMgr1.UpdateRunningView()

        On Error Resume Next
        Exit Sub

        ' Errors are logged and skipped in the same way as in the other switch methods.
        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub

    Private Sub SwitchView_Schedule()
        ' Targets mgrViewSchedule. pnlMain and ucScheduleView_FTMgr1 are shown only when the
        ' stored view already equals that value, and UpdateScheduleView runs at the end
        ' regardless.
        On Error GoTo PROC_ERR

        With pnlMaster
            .Enabled = True
            .Visible = True
        End With

        With pnlActivationMessages
            .Visible = False
            .Enabled = False
        End With

        With pnlSplash
            .Visible = False
            .Enabled = False
        End With

        With pnlDashboard
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewDashboard)
        End With

        ' If mvenmCurrentMgrView holds, say, mgrViewJobs when this runs, pnlMain is still shown,
        ' but through the jobs comparison elsewhere, not this one; here it evaluates to False.
        With pnlMain
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucRunningView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewRunning)
        End With

        With pnlDivider_Tracking
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucBotView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewBots)
        End With

        With ucCredentialView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewCredentials)
        End With

        With ucHistoryView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewHistory)
        End With

        With ucJobView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewJobs)
        End With

        With ucScheduleView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewSchedule)
        End With

        With ucTriggerView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewTracking)
        End With

        With ucQueueItemView_FTMgr1
            .Enabled = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
            .Visible = (mvenmCurrentMgrView = genmMgrView.mgrViewQueueItems)
        End With

        SwitchView_Toolbar(genmMgrView.mgrViewSchedule)
        ' The schedule view reloads only after the toolbar has been styled for the current startup
        ' step.
        ucScheduleView_FTMgr1.UpdateScheduleView()

        On Error Resume Next
        Exit Sub

        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub

    Private Sub SwitchView_Toolbar(ByVal venmView As genmMgrView)
        ' Restyles the toolbar's DASHBOARD entry for the eight content views listed in the first
        ' Case. Any other value, such as mgrViewDashboard or mgrViewTracking, is only reported as
        ' unexpected and leaves the toolbar unchanged. Only the item whose Key is "DASHBOARD" is
        ' modified; all other items fall into an empty Case Else.
        On Error GoTo PROC_ERR

        Select Case venmView
            Case genmMgrView.mgrViewRunning,
                 genmMgrView.mgrViewSchedule,
                 genmMgrView.mgrViewHistory,
                 genmMgrView.mgrViewBots,
                 genmMgrView.mgrViewCredentials,
                 genmMgrView.mgrViewJobs,
                 genmMgrView.mgrViewTrigger,
                 genmMgrView.mgrViewQueueItems

                ' The loop walks every menu item in tbrMain but acts only on the one whose Key
                ' matches "DASHBOARD". If no item has that key, nothing changes.
                For Each coItem As CToolbarItem In tbrMain.MenuItems
                    With coItem
                        Select Case .Key
                            Case "DASHBOARD"
                                ' The entry is made visible in both branches. The startup step
                                ' decides only its lock, colours and expansion.
                                .Visible = True
                                ' Once startup has reached startupStepComplete, the entry is
                                ' locked in its expanded state with colours from mobjTheme. Before
                                ' that it is unlocked, its collapsed back colour is cleared, and
                                ' it is collapsed. Example: a call during an earlier startup step
                                ' leaves DASHBOARD visible but collapsed and unlocked.
                                If mvenmStartupStep = genmManagerStartupStep.startupStepComplete Then
                                    .Locked = True
                                    ' The expanded and not-expanded back colours are both set to
                                    ' the theme's secondary header colour, so the entry looks the
                                    ' same whichever state it is drawn in.
                                    .MenuPlaceholderBackcolorExpanded = mobjTheme.SecondaryHeaderBackcolor
                                    .MenuPlaceholderBackcolorNotExpanded = mobjTheme.SecondaryHeaderBackcolor
                                    .MenuPlaceholderForecolorExpanded = mobjTheme.ToolbarForecolor
                                    .Expanded = True
                                Else
                                    .Locked = False
                                    ' Only the not-expanded back colour is reset to Nothing.
                                    ' Expanded colours set by an earlier pass through the other
                                    ' branch stay on the item.
                                    .MenuPlaceholderBackcolorNotExpanded = Nothing
                                    .Expanded = False
                                End If
                                ' Hover state is cleared in both branches, so the entry does not
                                ' keep a highlight from before the switch.
                                .Hovered = False

                            Case Else
                        End Select
                    End With
                Next

            ' Unlisted views are not treated as errors. They produce a black trace line when
            ' tracing is on and a printed message, and the method then exits normally.
            Case Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Unexpected Manager View -> " & venmView.ToString, 0, 0, False, genmTraceLineColor.traceLineColorBlack, True, False, -1)
                End If
                MyPrintMsg(MethodInfo.GetCurrentMethod(), "Unexpected Manager View -> " & venmView.ToString)
        End Select

        On Error Resume Next
        Exit Sub

        ' Errors raised while styling toolbar items are logged, printed and skipped, so later
        ' items in the loop are still processed.
        PROC_ERR:
        Dim lngErrNbr As Integer = Err.Number
        Dim strErrDescr As String = Err.Description
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr, 0, genmTraceLineColor.traceLineColorRed, -1)
            End If
            MyPrintErr(MethodInfo.GetCurrentMethod(), lngErrNbr, strErrDescr)
            Resume Next
    End Sub
End Class
