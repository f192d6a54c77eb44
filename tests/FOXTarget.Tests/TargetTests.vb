''' <summary>
''' Tests single actions of the session's Target_None target that need no data source: a message
''' box, speed, saving the botflow, closing, mode and waiting on a ping. Each test makes a fresh
''' session, builds one action with NewAction and calls the matching Execute_ method directly, then
''' checks the return value, the run settings' error flag or a raised event. The message test
''' answers the modal box itself from an Application.Idle handler, since the box blocks the call
''' until it is closed.
''' </summary>
Public Class TargetTests
    <Fact>
    Public Sub ShowMessage_IsShownByTheSessionWithItsTokensTranslated()
        Dim objSession = NewSession()
        AddVariable(objSession, "Count", "3")
        Dim strShown As String = Nothing
        Dim hdlIdle As EventHandler = Nothing
        ' Runs on each idle tick until a modal form is open; it removes itself first so it handles
        ' only that one box, reads the caption and text, then closes the box with OK so the action
        ' can return.
        hdlIdle = Sub(sender, e)
                      Dim frmModal As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                      If frmModal Is Nothing Then Exit Sub
                      RemoveHandler Application.Idle, hdlIdle
                      ' Mono's message box form keeps its text in msgbox_text.
                      strShown = frmModal.Text & ": " & CStr(frmModal.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frmModal))
                      frmModal.DialogResult = DialogResult.OK
                  End Sub
        AddHandler Application.Idle, hdlIdle

        objSession.Target.Target_None.Execute_ShowMessage(NewAction("MESSAGETITLE", "", "MESSAGEMESSAGE", "[%Count] rows done", "MESSAGEICON", "Warning"))

        ' MESSAGETITLE is empty, yet the caption is expected to be the icon name, Warning, and the
        ' Count token is translated to 3.
        Assert.Equal("Warning: 3 rows done", strShown)
    End Sub

    <Fact>
    Public Sub SetSpeed_FullSpeedLetterAloneSetsTheSpeed()
        Dim objSession = NewSession()
        Dim strSpeed As String = Nothing
        ' ChangeSpeed hands over the new speed as text; the handler only records it.
        AddHandler objSession.Target.Target_None.ChangeSpeed, Sub(strNewSpeed) strSpeed = strNewSpeed

        Assert.True(objSession.Target.Target_None.Execute_SetSpeed(NewAction("genmConstActionValue", "F")))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
        ' The speed sent is capped by the licence's speed limit.
        Assert.NotNull(strSpeed)
    End Sub

    <Fact>
    Public Sub SaveBotflow_ReportsWhetherTheBotflowWasSaved()
        Dim objSession = NewSession()
        Dim strFile As String = IO.Path.Combine(NewFolder(), "Flow.fox")

        objSession.Project.FullPath = strFile
        Assert.True(objSession.Target.Target_None.Execute_SaveBotflow(NewAction()))
        Assert.True(IO.File.Exists(strFile))
        ' The new path sits under a folder that does not exist, so the save fails and the action
        ' returns False.
        objSession.Project.FullPath = IO.Path.Combine(strFile & ".missing", "Flow.fox")
        Assert.False(objSession.Target.Target_None.Execute_SaveBotflow(NewAction()))
    End Sub

    <Fact>
    Public Sub CloseApp_AnErrorWhileClosingFailsTheAction()
        Dim objSession = NewSession()
        Dim objAction = NewAction("SAVEOPTION", FOXEnum.genmCloseAppSaveOptions.genmCloseAppSaveOptionsDontSave)
        objAction.ActionType = FOXEnum.genmAction.genmActionCloseApp
        ' The handler throws, and the action is expected to catch it and report failure rather
        ' than let the exception out.
        AddHandler objSession.Target.Target_None.TerminateSession, Sub(blnPrompt, blnSave) Throw New InvalidOperationException("close failed")

        Assert.False(objSession.Target.Target_None.Execute_VariousShutdownRoutines(objAction))
    End Sub

    <Fact>
    Public Sub SetMode_AValueThatIsNoModeFailsAndKeepsTheMode()
        Dim objSession = NewSession()
        Dim objNone = objSession.Target.Target_None

        Assert.True(objNone.Execute_SetMode(NewAction("SETMODEVALUE", FOXEnum.genmMode.genmModeRun)))
        ' "fast" is no genmMode value; the failed call must leave the Run mode set by the first
        ' call.
        Assert.False(objNone.Execute_SetMode(NewAction("SETMODEVALUE", "fast")))
        Assert.Equal(FOXEnum.genmMode.genmModeRun, objSession.Run.RunSettings.Mode)
    End Sub

    <Fact>
    Public Sub WaitForPing_AnUnreadableSettingFailsTheWait_AHostNameThatDoesNotResolveIsDown()
        Dim objSession = NewSession()
        ' The units are given as the text "seconds" instead of a genmWaitForPingTimeoutUnits
        ' value, which is expected to fail the action and set the error flag.
        Assert.False(objSession.Target.Target_None.Execute_WaitForPing(NewAction("WAITFORPING_HOST", "127.0.0.1", "WAITFORPING_TIMEOUT", "300",
            "WAITFORPING_TIMEOUTUNITS", "seconds", "WAITFORPING_WAITFOR", FOXEnum.genmWaitForPingWaitFor.NetworkInterfaceDownThenUp)))
        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)

        objSession = NewSession()
        ' The .invalid host name never resolves and is expected to count as down, so waiting for
        ' up then down succeeds within the 300-millisecond timeout without an error.
        Assert.True(objSession.Target.Target_None.Execute_WaitForPing(NewAction("WAITFORPING_HOST", "no-such-host.invalid", "WAITFORPING_TIMEOUT", "300",
            "WAITFORPING_TIMEOUTUNITS", FOXEnum.genmWaitForPingTimeoutUnits.Milliseconds, "WAITFORPING_WAITFOR", FOXEnum.genmWaitForPingWaitFor.NetworkInterfaceUpThenDown)))
        Assert.False(objSession.Run.RunSettings.Error_Action.ErrorOccurred, objSession.Run.RunSettings.Error_Action.ErrorDesc)
    End Sub
End Class
