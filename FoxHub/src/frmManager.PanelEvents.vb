' Handles events from the trigger view control, the account panel and the account panel's three
' sub-panels (language, experience level, theme) on the manager form. Trigger view events set the
' trigger context menu state, refresh the running or history view, drop a disabled trigger's
' thread from the session, and black out the main nav bar. Account panel commands close the panel
' and then run the matching DoCmd_ routine. The focus handlers work together so that the account
' panel stays open while focus or the cursor is on it or one of its sub-panels, and closes
' otherwise. Each handler sends errors to a label that logs them through MyPrintErr, plus a red
' trace line when tracing is on, and then resumes.
Imports System.Drawing.Drawing2D
Imports FOXControls.ucRoundedImage
Imports FOXDiag.modDiag
Imports FOXEnum.genmMgrView
Imports FOXIMAPAPI
Imports DraroRa.cTriggerItem
Imports FOXTokens

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form


#Region " Account Panel Declarations "

#End Region

    ''' <summary>
    ''' The Disable item's check mark shows the opposite of the trigger's enabled state. The edit,
    ''' enable, disable and delete items and the details divider are enabled only when exactly one
    ''' trigger is selected. For example, with 0 or 3 selected, all five are greyed out but the menu
    ''' still opens.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr1_ShowContextMenu(pntMouseLoc As Point, venmCurrentView As FOXEnum.genmMgrView, blnEnabled As Boolean, intSelectedCount As Integer) Handles ucTriggerView_FTMgr1.ShowContextMenu
        On Error GoTo PROC_ERROR

        With Me.tbrMain
            .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Checked = Not blnEnabled
            If intSelectedCount = 1 Then
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Enabled = True
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_EDIT).Enabled = True
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_ENABLE).Enabled = True
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DELETE).Enabled = True
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DETAILSDIV).Enabled = True
            Else
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DISABLE).Enabled = False
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_EDIT).Enabled = False
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_ENABLE).Enabled = False
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DELETE).Enabled = False
                .MenuItem(mstrPOPUPMENU_TRIGGERITEMS_DETAILSDIV).Enabled = False
            End If
            ' The menu opens at the mouse location the trigger view passed in, after its item
            ' states have been set above.
            .ShowContextMenu(mstrPOPUPMENU_TRIGGERITEMS, pntMouseLoc)
        End With

        ' Switching to Resume Next before Exit Sub turns off the GoTo handler, so nothing on the
        ' way out can jump back into PROC_ERROR.
        On Error Resume Next
        Exit Sub
PROC_ERROR:
        ' Err.Number and Err.Description are copied first because the logging call below could
        ' reset Err.
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        ' Resume Next continues with the statement after the one that failed, so one failing menu
        ' item does not stop the rest of the routine, including showing the menu.
        Resume Next
    End Sub

    ''' <summary>
    ''' Only the running and history views have a refresh here; any other view value passes through
    ''' with no effect.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr1_RefreshManagerView(venmMgrView As FOXEnum.genmMgrView) Handles ucTriggerView_FTMgr1.RefreshManagerView
        On Error GoTo PROC_ERROR

        Select Case venmMgrView
            Case eRunningView
                Me.ucRunningView_FTMgr1.UpdateRunningView()
            Case eHistoryView
                Me.ucHistoryView_FTMgr1.UpdateHistoryView()
        End Select

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' The trace line is written only when a diagnostics object exists and tracing is on;
        ' MyPrintErr runs in every case.
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Finds the session's trigger thread whose item has the same TriggerItemID as the selected
    ''' trigger. It matches by ID rather than by object reference, so a different CTriggerItem
    ''' instance with the same ID still matches.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr1_TriggerDisabled(ByRef objSelectedTrigger As DraroRa.CTriggerItem) Handles ucTriggerView_FTMgr1.TriggerItemDisabled
        Dim intPosition As Integer

        ' intPosition counts the threads visited so far and is used as the RemoveAt index below.
        intPosition = 0

        On Error GoTo PROC_ERROR

        For Each objTrigger As DraroRa.CTriggerItemThread In Me.mobjSession.TriggerItemsThread
            intPosition += 1

            ' The array literal wraps the thread's single TriggerItem, so this inner loop runs
            ' exactly once per thread.
            For Each obj As DraroRa.CTriggerItem In {objTrigger.TriggerItem}
                If obj.TriggerItemID = objSelectedTrigger.TriggerItemID Then
                    ' The RunTriggerItemJobs handler is detached before disposal so that the
                    ' trigger view no longer gets job requests from this item.
                    RemoveHandler obj.RunTriggerItemJobs, AddressOf Me.ucTriggerView_FTMgr1.HandleTriggerItemRunJobs
                    objTrigger.Dispose()
                    Me.mobjSession.TriggerItemsThread.RemoveAt(intPosition)
                End If
            Next

        Next


        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the trigger view's blackout flag straight to the nav bar; the trace entry is written
    ''' only when tracing is on.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr1_RichMenuToggled(blnBlackout As Boolean) Handles ucTriggerView_FTMgr1.RichMenuToggle
        On Error GoTo PROC_ERROR

        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "In frmManager SetBlackout", 0, 0, False, FOXEnum.genmTraceLineColor.eBlack, True, False, -1)
        End If
        Me.ucMainNavBar1.BlackedOut = blnBlackout

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

#Region " Account Panel Events "
    ''' <summary>
    ''' Each account panel command below closes the account panel first and then runs its DoCmd_
    ''' routine.
    ''' </summary>
    Private Sub mobjAccountPanel_ChangePassword() Handles mobjAccountPanel.ChangePassword
        On Error GoTo PROC_ERROR

        HideAccountPanel()

        DoCmd_ChangePassword()

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Applies the level chosen from the account panel. Unlike the sub-panel handler below, it does
    ''' not push the session user back into the account panel.
    ''' </summary>
    Private Sub mobjAccountPanel_ExperienceLevelChanged(venmMinExperienceLevel As FOXEnum.genmExperienceLevel) Handles mobjAccountPanel.ExperienceLevelChanged
        On Error GoTo PROC_ERROR

        ApplyExperienceLevel(venmMinExperienceLevel)

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub mobjAccountPanel_lockHubClicked() Handles mobjAccountPanel.LockHubClicked
        On Error GoTo PROC_ERROR

        HideAccountPanel()
        DoCmd_LockHub()

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' The account panel loses focus whenever the user moves into one of its sub-panels. Leaving
    ''' early in those cases keeps both panels open.
    ''' </summary>
    Private Sub mobjAccountPanel_LostFocus(sender As Object, e As EventArgs) Handles mobjAccountPanel.LostFocus
        On Error GoTo PROC_ERROR

        'DO NOT CHANGE ORDER OF CHECKS IN THIS ROUTINE!!!
        If mobjLanguagePanel IsNot Nothing AndAlso mobjLanguagePanel.ContainsFocus Then
            'Language change panel has focus
            Exit Sub

        ElseIf mobjExperienceLevelPanel IsNot Nothing AndAlso mobjExperienceLevelPanel.ContainsFocus Then
            'experience level change panel has focus
            Exit Sub

        ElseIf mobjThemePanel IsNot Nothing AndAlso mobjThemePanel.ContainsFocus Then
            'theme change panel has focus
            Exit Sub

        End If

        ' Cursor.Position is in screen coordinates, so it is converted to the account panel's
        ' client coordinates before the hit test against ClientRectangle.
        Dim pntCurPos As Point = Cursor.Position
        pntCurPos = mobjAccountPanel.PointToClient(pntCurPos)

        ' If the cursor is still over the account panel, focus goes back to it instead of closing
        ' it. This covers clicks on its own non-focusable areas.
        If mobjAccountPanel.ClientRectangle.Contains(pntCurPos) Then
            'account panel has focus
            mobjAccountPanel.Focus()

        Else
            'neither panel has focus, so hide my panel
            Me.HideAccountPanel()

        End If

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' All three sub-panels are hidden first, so at most one is visible after hovering. A menu type
    ''' other than the three listed leaves all of them hidden.
    ''' </summary>
    Private Sub mobjAccountPanel_MenuHovered(venmMenuType As FOXEnum.genmAccountPanelMenuType) Handles mobjAccountPanel.MenuHovered
        On Error GoTo PROC_ERROR

        HideExperienceLevelPanel()
        HideLanguagePanel()
        HideThemePanel()

        Select Case venmMenuType
            Case FOXEnum.genmAccountPanelMenuType.eExperienceLevel
                ShowExperienceLevelPanel()

            Case FOXEnum.genmAccountPanelMenuType.eLanguage
                ShowLanguagePanel()

            Case FOXEnum.genmAccountPanelMenuType.eTheme
                ShowThemePanel()

        End Select

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub mobjAccountPanel_MouseLeave(sender As Object, e As EventArgs) Handles mobjAccountPanel.MouseLeave
        On Error GoTo PROC_ERROR

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the account panel before opening the photo editor form.
    ''' </summary>
    Private Sub mobjAccountPanel_RequestEditPhotoEvent() Handles mobjAccountPanel.RequestEditPhotoEvent
        On Error GoTo PROC_ERROR

        Me.HideAccountPanel()
        Me.DoCmd_ShowPhotoEditorForm()

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the account panel before showing the manager preferences.
    ''' </summary>
    Private Sub mobjAccountPanel_showManagerPrefs() Handles mobjAccountPanel.ShowPreferencesForm
        On Error GoTo PROC_ERROR

        HideAccountPanel()

        Me.DoCmd_ShowManagerPrefs()

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the account panel before the log-out command runs.
    ''' </summary>
    Private Sub mobjAccountPanel_SignOutClicked() Handles mobjAccountPanel.SignOutClicked
        On Error GoTo PROC_ERROR

        HideAccountPanel()
        DoCmd_LogOut()

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.eRed, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' After the level is applied, the account panel gets the session's current user again and
    ''' repaints, so it shows the new level. This is skipped when no account panel exists.
    ''' </summary>
    Private Sub mobjExperienceLevelPanel_ExperienceLevelChanged(venmNewExperienceLevel As FOXEnum.genmExperienceLevel) Handles mobjExperienceLevelPanel.ExperienceLevelChanged
        On Error GoTo PROC_ERROR

        ApplyExperienceLevel(venmNewExperienceLevel)
        If Me.mobjAccountPanel IsNot Nothing Then
            Me.mobjAccountPanel.CurrentUser = Me.mobjSession.CurrentUser
            Me.mobjAccountPanel.Refresh()
        End If

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' A sub-panel closes itself as soon as it loses focus. The cursor test that follows then
    ''' decides whether the parent account panel keeps focus or closes as well, the same way the
    ''' account panel's own LostFocus handler does.
    ''' </summary>
    Private Sub mobjExperienceLevelPanel_LostFocus(sender As Object, e As EventArgs) Handles mobjExperienceLevelPanel.LostFocus
        On Error GoTo PROC_ERROR

        Me.HideExperienceLevelPanel()

        Dim pntCurPos As Point = Cursor.Position
        pntCurPos = mobjAccountPanel.PointToClient(pntCurPos)

        If mobjAccountPanel.ClientRectangle.Contains(pntCurPos) Then
            'account panel has focus
            mobjAccountPanel.Focus()

        Else
            'neither panel has focus, so hide my panel
            Me.HideAccountPanel()

        End If

        On Error Resume Next
        Exit Sub
PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same rule as the experience level panel: hide the language panel, then keep the account
    ''' panel only if the cursor is over it.
    ''' </summary>
    Private Sub mobjLanguagePanel_LostFocus(sender As Object, e As EventArgs) Handles mobjLanguagePanel.LostFocus
        On Error GoTo PROC_ERROR

        Me.HideLanguagePanel()

        Dim pntCurPos As Point = Cursor.Position
        pntCurPos = mobjAccountPanel.PointToClient(pntCurPos)

        If mobjAccountPanel.ClientRectangle.Contains(pntCurPos) Then
            'account panel has focus
            mobjAccountPanel.Focus()

        Else
            'neither panel has focus, so hide my panel
            Me.HideAccountPanel()

        End If

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same rule for the theme panel: it always closes on losing focus, and the account panel
    ''' closes too unless the cursor lies within its client area.
    ''' </summary>
    Private Sub mobjThemePanel_LostFocus(sender As Object, e As EventArgs) Handles mobjThemePanel.LostFocus
        On Error GoTo PROC_ERROR

        HideThemePanel()

        Dim pntCurPos As Point = Cursor.Position
        pntCurPos = mobjAccountPanel.PointToClient(pntCurPos)

        If mobjAccountPanel.ClientRectangle.Contains(pntCurPos) Then
            'account panel has focus
            mobjAccountPanel.Focus()

        Else
            'neither panel has focus, so hide my panel
            Me.HideAccountPanel()

        End If

        On Error Resume Next
        Exit Sub

PROC_ERROR:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub


#End Region

End Class
