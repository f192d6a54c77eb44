' Form logic for FoxHub's main window: startup setup of the shared diagnostics, theme, constants
' and language objects, layout of the splash screen, building of the diagnostics toolbar, and
' writing an environment header into the diagnostic trace, plus helpers for the tray, bots, the
' bot grid and the divider. Init_PreSplashScreen must run first, because the splash, the views and
' the toolbar all read mobjTheme, mobjLanguage and mobjDiag, which it creates. Every method sends
' runtime errors to an ErrorHandler label that logs through MyPrintErr and then uses Resume Next.
' A failing statement is therefore skipped and the method carries on with the next one.
Option Explicit On
Option Infer Off
Imports System.IO
Imports System.Threading
Imports FOXEnum
Imports FOXDiag
Imports FOXConstants
Imports ValleMex
Imports ValleMex.ccToolbar
Imports DraroRa

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

#Region " Private Methods (Init)"
    ''' <summary>
    ''' Creates the shared objects in dependency order. Diag comes first so the language object can
    ''' take it. The theme comes before the views and splash colours that read it, and the language
    ''' object comes before the startup label's text lookup. Because errors resume at the next
    ''' statement, a failed step does not stop the later steps, but they may then see a Nothing
    ''' object.
    ''' </summary>
    Private Sub Init_PreSplashScreen()
        On Error GoTo ErrorHandler

        '************************************************
        '*** Create mobjDiag.
        '************************************************
        mobjDiag = New FOXDiag.CDiag
        mobjDiag.LogFoxBotEvents = True

        '************************************************
        '*** Create mobjTheme.
        '************************************************
        mobjTheme = New FOXThemes.CTheme
        ' The theme is switched before it is handed to the views and before FoxHubSplashBackcolor
        ' is read below, so they all pick up the FOXTROT settings.
        mobjTheme.SwitchTheme(genmAppThemes.FOXTROT, True)

        '************************************************
        '*** Create mobjConstants.
        '************************************************
        If mobjConstants Is Nothing Then
            mobjConstants = New FOXConstants.CConstants
        End If
        gstrPRODUCT_NAME_FOXTROT = "FoxHub"

        '************************************************
        '*** Create mobjLanguage.
        '************************************************
        mobjLanguage = New FOXLanguage.CLanguage
        ' The language object gets the diag object before its first Lang lookup, which is the
        ' startup status text further down.
        mobjLanguage.Diag = mobjDiag

        '************************************************
        '*** Set basic properties
        '************************************************
        Me.Icon = My.Resources.CytemexFoxHub
        Me.Text = "FoxHub"
        Me.MinimumSize = New Size(500, 500)
        Me.BackColor = Color.White


        '************************************
        '*** Set themes for all views. ***
        '************************************
        With ucRunningView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucJobView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucBotView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucHistoryView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucScheduleView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucCredentialView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucTriggerView_FTMgr1
            .Theme = mobjTheme
        End With
        With ucQueueItemView_FTMgr1
            .Theme = mobjTheme
        End With


        '************************************************
        '*** Set pnlSplash' properties.
        '************************************************
        With pnlSplash
            ' The splash colour must be set before pnlActivationMessages copies it below.
            .BackColor = mobjTheme.FoxHubSplashBackcolor
        End With

        '************************************************
        '*** Set picSplashLogo' properties.
        '************************************************
        With picSplashLogo
            .BackColor = Color.Transparent
            ' PictureBox AutoSize follows the Image property, which is not set here, so the
            ' explicit Size on the next lines is what fits the box to the background logo.
            .BackgroundImage = My.Resources.CYTEMEX_FOXHUB_LOGO
            .SizeMode = PictureBoxSizeMode.AutoSize
            .TabStop = False
            .Size = My.Resources.CYTEMEX_FOXHUB_LOGO.Size
        End With

        '************************************************
        '*** Set lblStartupStatus' properties.
        '************************************************
        With lblStartupStatus
            .Font = New Font("Segoe UI", 13, FontStyle.Regular)
            .ForeColor = Color.FromArgb(117, 162, 238)
            .BackColor = Color.Transparent
            .TextAlign = ContentAlignment.MiddleCenter
            ' The status text is the localized "starting" string with "..." appended, so it
            ' depends on mobjLanguage already existing.
            .Text = mobjLanguage.Lang("MAINFORM_SPLASH_STARTING") & "..."
        End With

        '************************************************
        '*** Set pnlActivationMessages' properties.
        '************************************************
        With pnlActivationMessages
            ' Copies the splash panel's colour, so this block has to stay after the pnlSplash
            ' block.
            .BackColor = pnlSplash.BackColor
            .TabStop = False
            .Visible = False
            .Enabled = False
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End With

        '************************************************
        '*** Hide the diagnostics toolbar.
        '************************************************
        With tbrDiag
            .Visible = False
            .Enabled = False
        End With

        '************************************************
        '*** Set pnlMaster's properties.
        '************************************************
        With pnlMaster
            .TabStop = False
            .BackColor = Color.Transparent
        End With


        '************************************************
        '*** Layout the dashboards.
        '************************************************
        With pnlDashboard
            .TabStop = False
        End With

        '************************************************
        '*** Apply the diagnostics toolbar theme.
        '************************************************
        ApplyDiagToolbarTheme()

        '************************************************
        '*** Set basic tbrDiag properties.
        '************************************************
        With tbrDiag
            .TabStop = False
            .Location = New Point(0, 0)
            .MainImageList = ilMain
            .Height = 43
            .Visible = False
            .Redraw = False  'set to False to prevent flicker

            '*** Add START button.
            .AddItem("START", genmToolbarItemType.mtbrTypeButton, "LOG_LIGHT")

            '*** Add CANCEL button.
            .AddItem("CANCEL", genmToolbarItemType.mtbrTypeButton, "DELETE_LIGHT", , , , False)

            '*** Add LOG dropdown.
            .AddItem(mstrMENU_DIAG_LOG, genmToolbarItemType.mtbrTypeDropDownMenu, , "Log", , , , , , , -2)

            '*** Add dividing line.
            .AddItem("DIV2", genmToolbarItemType.mtbrTypeDivider)

            '*** Add TOOLS dropdown.
            .AddItem(mstrMENU_DIAG_TOOLS, genmToolbarItemType.mtbrTypeDropDownMenu, , "Tools")

            '*** Add CLOSE button.
            .AddItem("CLOSE", genmToolbarItemType.mtbrTypeButton, "DIAG_CLOSE", , , True)


            .Redraw = True    'set to True to redraw the control

            ' DIAG/LOG
            With .Item(mstrMENU_DIAG_LOG).Menu
                .AddMenuItem(mstrMENU_DIAG_LOG_STARTTOFILE, genmMenuItemType.mmniTypeMenuItem, "Start (to file)", "DIAG_STARTLOGTOFILE")
                .AddMenuItem(mstrMENU_DIAG_LOG_DIV1, genmMenuItemType.mmniTypeDivider)
                .AddMenuItem(mstrMENU_DIAG_LOG_START, genmMenuItemType.mmniTypeMenuItem, "Start", "LOG_LIGHT")
                .AddMenuItem(mstrMENU_DIAG_LOG_STOP, genmMenuItemType.mmniTypeMenuItem, "Stop", "DIAG_STOPLOG")
                .AddMenuItem(mstrMENU_DIAG_LOG_CANCEL, genmMenuItemType.mmniTypeMenuItem, "Cancel", "DELETE_LIGHT")
            End With

            '//// DIAG/TOOLS
            With .Item(mstrMENU_DIAG_TOOLS).Menu
                .AddMenuItem(mstrMENU_DIAG_TOOLS_DIAGVIEW1, , "Diag View 1...")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_DIAGVIEW2, , "Diag View 2...")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_DIV1, genmMenuItemType.mmniTypeDivider)
                .AddMenuItem(mstrMENU_DIAG_TOOLS_SHOWFUTUREFEATURES, , "Show Future Features")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_CLEAREXPERIENCELEVEL, , "Clear Experience Level")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_DIV2, genmMenuItemType.mmniTypeDivider)
                .AddMenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERS, , "★ Language Markers")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_LANGUAGEMARKERSNUMBERED, , "★ Language Markers (Numbered)")
                .AddMenuItem(mstrMENU_DIAG_TOOLS_DIV3, genmMenuItemType.mmniTypeDivider)
                .AddMenuItem(mstrMENU_DIAG_TOOLS_GO_TO_FTMANAGER_MDB, , "Go to FTManager.mdb...")
            End With
        End With


        '************************************************
        '*** Adjust the diagnostics tools.
        '************************************************
        AdjustDiagTools()

        '************************************************
        '*** Enable/disable menu items to reflect login status.
        '************************************************
        LockSessionDependentDiagTools(True)

        '************************************************
        '*** Set themes on remaining toolbars.
        '************************************************
        With tbrMain
            .Theme = mobjTheme
        End With


        ' This is the normal exit path; the ErrorHandler label below is reached only through the
        ' On Error jump.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Resume Next returns to the statement after the one that failed, so setup continues past
        ' any single failure.
        Resume Next
    End Sub

    ''' <summary>
    ''' Sizes and raises the splash panel so it covers the screen's working area, leaving the
    ''' diagnostics toolbar exposed when diag tools are active.
    ''' </summary>
    Private Sub Init_Splash()
        On Error GoTo ErrorHandler

        '************************************************
        '*** Set pnlSplash's position and size to 
        '*** match the working area of the screen.
        '************************************************
        With pnlSplash
            .TabStop = False
            ' When diag tools are on, the splash starts under tbrDiag. For example, with the
            ' toolbar at (0,0) and a height of 43, the panel goes to (0,43). When mobjDiag is
            ' missing or the mode is mdtmNone, it starts at (0,0).
            If mobjDiag IsNot Nothing Then
                If mobjDiag.DiagToolsMode <> genmDiagToolsMode.mdtmNone Then
                    .Location = New Point(0, tbrDiag.Bottom)
                Else
                    .Location = New Point(0, 0)
                End If
            Else
                .Location = New Point(0, 0)
            End If
            ' The size is the working area (the screen minus the taskbar) of the display at point
            ' (0,0), and it is read twice, once for the width and once for the height.
            .Size = New Size(Screen.GetWorkingArea(New Point(0, 0)).Width, Screen.GetWorkingArea(New Point(0, 0)).Height)
            ' Brings the panel in front of sibling controls so it covers them while startup runs.
            .BringToFront()
        End With

        '************************************************
        '*** Reset the splash screen's appearance.
        '************************************************
        picSplashLogo.Visible = False
        lblStartupStatus.Visible = False

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes trace enter and exit entries around its body only when mobjDiag exists and tracing is
    ''' on.
    ''' </summary>
    Private Sub Init_StartupPage_And_ProcessCommandLine()
        Dim strScreenFTCode As String = String.Empty

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0)
            End If
        End If

        ' Switching to Resume Next here means a failure while writing the exit trace is ignored
        ' instead of jumping back into the handler.
        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Sub
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub
ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' The error is recorded in the trace when tracing is on, and it is always passed to
        ' MyPrintErr as well.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Appends a block of environment details to the diagnostic trace, framed by two lines of 100
    ''' bullets. In Virtual mode it writes header lines that also include line and error counts.
    ''' Otherwise it writes ordinary trace items tagged with this method, without the counts.
    ''' </summary>
    Private Sub InsertDiagHeader()
        On Error GoTo ErrorHandler

        Dim objEnvironment As FOXCore.CGeneric_Environment = Nothing
        Dim strCaptionLeft As String = String.Empty
        Dim strCaptionRight As String = String.Empty
        Dim lngLogLines As Integer = 0
        Dim lngErrors As Integer = 0

        With mobjDiag
            If .Virtual Then
                Dim objTraceItem As CDiagTraceItem
                Dim I As Integer

                ' The trace collection is indexed from 1 to Count. Counts are taken before any
                ' header lines are added, so this header is not included in its own totals. An
                ' item that is both a header line and an error counts as an error but not as a log
                ' line.
                For I = 1 To mobjDiag.TraceItems.Count
                    objTraceItem = mobjDiag.TraceItems(I)
                    If Not objTraceItem.IsHeaderLine Then
                        lngLogLines = lngLogLines + 1
                    End If
                    If objTraceItem.IsError Then
                        lngErrors = lngErrors + 1
                    End If
                    objTraceItem = Nothing
                Next
                .AddTraceHeaderLine(StrDup(100, "•"), , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "Product"
                strCaptionRight = gstrPRODUCT_NAME_FOXTROT
                ' Each label is padded with dots to a fixed width: caption, a space, (15 - caption
                ' length) dots, " :  ", then the value. For example, "OS" gets 13 dots, so the
                ' colons line up. Captions must stay under 16 characters, because StrDup rejects a
                ' negative count.
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "OS"
                ' One environment object serves the OS, IE version and domain lookups; it is
                ' released after the With block.
                objEnvironment = New FOXCore.CGeneric_Environment
                strCaptionRight = objEnvironment.GetOSName
                strCaptionRight = strCaptionRight & " " & objEnvironment.GetOSVersion
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "IE Version"
                strCaptionRight = objEnvironment.GetIEVersion
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "PC Name"
                strCaptionRight = System.Environment.MachineName & " on " & objEnvironment.GetDomainName
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "Log Date"
                ' The date is formatted as month/day/two-digit year from the local clock.
                strCaptionRight = Format(Now, "MM/dd/yy")
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "Log Lines"
                strCaptionRight = lngLogLines.ToString
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "Log Errors"
                strCaptionRight = lngErrors.ToString
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                strCaptionLeft = "Main Thread"
                ' This records the managed thread ID of whichever thread calls this method.
                strCaptionRight = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString
                .AddTraceHeaderLine(strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight, , genmTraceLineColor.mtlcRegular)

                .AddTraceHeaderLine(StrDup(100, "•"), , genmTraceLineColor.mtlcRegular)
            Else
                ' The non-virtual branch skips the Log Lines and Log Errors rows, because it has
                ' not counted any trace items.
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, StrDup(100, "•"))
                strCaptionLeft = "Product"
                strCaptionRight = gstrPRODUCT_NAME_FOXTROT
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                strCaptionLeft = "OS"
                objEnvironment = New FOXCore.CGeneric_Environment
                strCaptionRight = objEnvironment.GetOSName
                strCaptionRight = strCaptionRight & " " & objEnvironment.GetOSVersion
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                strCaptionLeft = "IE Version"
                strCaptionRight = objEnvironment.GetIEVersion
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                strCaptionLeft = "PC Name"
                strCaptionRight = System.Environment.MachineName & " on " & objEnvironment.GetDomainName
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                strCaptionLeft = "Log Date"
                strCaptionRight = Format(Now, "MM/dd/yy")
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                strCaptionLeft = "Main Thread"
                strCaptionRight = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString
                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, strCaptionLeft & " " & StrDup(15 - strCaptionLeft.Length, ".") & " :  " & strCaptionRight)

                .AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, StrDup(100, "•"))
            End If
        End With

        On Error Resume Next

ContinueHere:
        ' Releases the environment object on the normal path.
        objEnvironment = Nothing

        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Shows or hides the session-dependent diag toolbar items. The four keys in the first Case are
    ''' always made visible, and their Enabled state is left untouched. Every other item, dividers
    ''' included, is enabled and visible only when blnLocked is False. For example, with True, DIV2
    ''' and the Tools dropdown are hidden and disabled.
    ''' </summary>
    Private Sub LockSessionDependentDiagTools(blnLocked As Boolean)
        On Error GoTo ErrorHandler

        For Each objToolBarItem As CToolbarItem In tbrDiag.MenuItems
            With objToolBarItem
                Select Case .Key
                    Case "START", "CANCEL", mstrMENU_DIAG_LOG, "CLOSE"
                        .Visible = True
                    Case Else
                        .Enabled = Not blnLocked
                        .Visible = Not blnLocked
                End Select
            End With
        Next
        ' Forces a repaint so the visibility changes show immediately.
        tbrDiag.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' The static flag guards against re-entry. A nested call while one is running skips the body
    ''' and returns False. The tray icon is used only when the session reports RunningAsEXE;
    ''' otherwise nothing is hidden and the result is False.
    ''' </summary>
    Private Function MinimizeToTray() As Boolean
        'Returns whether the app was minimized to the tray.

        Static fblnExec As Boolean
        Dim fblnMinimized As Boolean = False

        On Error GoTo ErrorHandler

        If Not fblnExec Then
            fblnExec = True

            If Not mobjSession.FTWin32Helper.RunningAsEXE Then
            Else
                With NotifyIcon1
                    .Icon = Me.Icon
                    .BalloonTipIcon = ToolTipIcon.Info
                    .BalloonTipTitle = "FoxHub is still running"
                    .BalloonTipText = "FoxHub is still running, so it can continue managing botflows and bots."
                    .Text = "FoxHub"
                    .Visible = True
                    ' The balloon timeout is 25000 ms. The form is hidden afterwards, so the tray
                    ' icon becomes the only visible sign that the app is running.
                    .ShowBalloonTip(25000)
                End With
                Me.Visible = False
                fblnMinimized = True
            End If

            ' The result is assigned and the flag is cleared under Resume Next, so the flag is
            ' reset even if the tray setup raised an error.
            On Error Resume Next
            MinimizeToTray = fblnMinimized
            fblnExec = False
        End If

        Exit Function

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Looks the bot up by ID in mobjBots and asks the service client to pause it. An error in
    ''' either step is logged, and execution resumes at the next statement.
    ''' </summary>
    Private Sub PauseRunningBot(intBotID As Integer)
        Dim objBot As CBot = Nothing

        On Error GoTo ErrorHandler

        objBot = mobjBots.Bot(intBotID)
        mobjServiceClient.PauseRunningBot(objBot)

        On Error Resume Next

ContinueHere:
        objBot = Nothing

        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Asks the service client for the bot user's status, with trace entries that record the
    ''' calling thread's ID.
    ''' </summary>
    Private Function TestBotUserIsValid(objBot As CBot) As genmBotStatusForSpecificUser
        Dim intThreadCurrent As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.mtlcRegular, intThreadCurrent)
            End If
        End If

        ' Presetting unknown means that if the service call raises, the handler resumes past it
        ' and the function still returns unknown rather than the enum default.
        TestBotUserIsValid = genmBotStatusForSpecificUser.unknown
        TestBotUserIsValid = mobjServiceClient.TestBotUserIsValid(objBot)

        On Error Resume Next

ContinueHere:
        ' Clears only the local parameter, since it is passed ByVal; the caller's reference is
        ' unchanged.
        objBot = Nothing

        If mobjDiag Is Nothing Then
            Exit Function
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.mtlcRegular, intThreadCurrent)
            End If
        End If

        Exit Function

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Refreshes the bot grid from any thread.
    ''' </summary>
    Private Sub RefreshBotView()
        Dim intThreadCurrent As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId

        On Error GoTo ErrorHandler
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.mtlcRegular, intThreadCurrent)
            End If
        End If

        ' When called off the UI thread, UpdateGrid(False, -1) is marshalled through Invoke, which
        ' blocks until the UI thread has run it. The Action(Of Boolean, Integer) delegate must
        ' match UpdateGrid's signature.
        If InvokeRequired Then
            Dim d As New System.Action(Of Boolean, Integer)(AddressOf ucBotView_FTMgr1.UpdateGrid)
            Invoke(d, False, -1)
        Else
            ucBotView_FTMgr1.UpdateGrid(False, -1)
        End If

        On Error Resume Next
        If mobjDiag Is Nothing Then
            Exit Sub
        Else
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.mtlcRegular, intThreadCurrent)
            End If
        End If

        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the divider's position as a whole percentage of the client width, for example Left
    ''' 300 in a width of 1200 gives 25. CInt rounds halves to even, so 12.5 becomes 12. A zero
    ''' width makes the division Infinity or NaN, CInt then raises an overflow, and the stored
    ''' percent keeps its previous value.
    ''' </summary>
    Private Sub RememberDividerLoc()
        On Error GoTo ErrorHandler

        mintDividerLocPercent = CInt((pnlDivider_Tracking.Left / ClientSize.Width) * 100)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

End Class
