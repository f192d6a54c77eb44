' Sizes and builds the bot grid's columns, switches the control between an all-bots view and a
' single queue item view, and handles this control's diagnostic-mode, button, queue item and scan
' events. ResetGrid gets pixel widths from the GetLengthOfLongest functions, which measure text
' from mobjBots, mobjQueueItems and the session. It applies minimum widths, then re-adds the same
' six keyed columns that SetupGrid adds with fixed widths. SwitchView runs SetUpAllBotsView or
' SetUpQueueItemView, and the latter sets mobjQueueItem, which QueueItemContainsBotID later reads.
' Most procedures share one error pattern: trace through mobjDiag when tracing is on, report
' through MyPrintErr, then Resume Next past the statement that failed.
Option Strict On

Imports System.ComponentModel
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports DraroRa
Imports FOXThemes

Partial Public Class ucBotView_FTMgr
    Inherits UserControl

#Region "Properties"

    ' FIXED: 202504010 - Replace CCollection with native .NET Bots Dictionary
#End Region

    ''' <summary>
    ''' Hands False and the bot ID to UpdateGrid, which does the actual refresh. If UpdateGrid
    ''' raises, the error is traced and printed, and execution resumes at the statement after that
    ''' call, which is the PROC_EXIT path, so the refresh simply ends once the error is logged.
    ''' </summary>
    Public Sub Event_RefreshBotDisplay(intBotID As Integer)
        Const strPROC As String = "Handle BotEvents"

        Dim strKey As String = String.Empty

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' display bots based on  'botClass enum
        UpdateGrid(False, intBotID)

        ' ---------------------------------------------------------------------------
        '   the next two instruction need to stay
        ' ---------------------------------------------------------------------------
        ' normal Exit
PROC_EXIT:
        ' Exit Sub must stay ahead of PROC_ERR; without it the normal path would fall into the
        ' handler, log a zero error and reach Resume Next with no active error.
        On Error Resume Next

        Exit Sub

        ' error-handler
PROC_ERR:
        ' Err is read into locals once so the same number and text go to both the trace and
        ' MyPrintErr.
        Dim lngError = Err.Number
        Dim strError = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)

        Resume Next

    End Sub

    ''' <summary>
    ''' Returns the pixel width, measured by TextRenderer in a Segoe UI 10 font, of the bot computer
    ''' name with the most characters. Only that one string is measured, so character count and not
    ''' glyph width picks it. Returns 0 when mobjBots is Nothing. With no bots the string stays
    ''' empty and measures to about nothing, and ResetGrid then adds 40 and lifts the result to its
    ''' 100-pixel minimum.
    ''' </summary>
    Private Function GetLengthOfLongestBotName() As Integer

        Const strPROC As String = "GetLengthOfLongestBotName"

        Dim strMostLengthyString As String = String.Empty
        Dim rectTextBox As Size
        ' The font is created before the error handler is set and is disposed at PROC_EXIT on both
        ' the normal and the error path.
        Dim objFont As New System.Drawing.Font("Segoe UI", 10) ' base font

        Dim strError As String = String.Empty

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR


        ' Set first so that a failure further down, once resumed past, still leaves 0 as the
        ' result rather than an unset value.
        GetLengthOfLongestBotName = 0

        ' is pbjBots available
        If mobjBots Is Nothing Then

            ' don't propagate error

        Else

            ' FIXED: 20250402 - Replace CCollection with native .NET Bots Dictionary
            For Each objBot As CBot In mobjBots.Values
                ' Strict greater-than keeps the first name met among names of equal length; with
                ' names of 8, 12 and 12 characters the first 12-character one is kept.
                If objBot.BotComputerName.Length > strMostLengthyString.Length Then
                    strMostLengthyString = objBot.BotComputerName
                End If
            Next

            ' MeasureText returns a whole-pixel size for the single line; only its width is used
            ' as the column size.
            rectTextBox = TextRenderer.MeasureText(strMostLengthyString, objFont)

            GetLengthOfLongestBotName = rectTextBox.Width

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
PROC_EXIT:
        ' From here errors are ignored, so the font is still disposed after an earlier failure,
        ' and a failing dispose cannot re-enter PROC_ERR.
        On Error Resume Next

        objFont.Dispose()
        objFont = Nothing

        Exit Function

PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Function
    ''' <summary>
    ''' Measures the longest friendly detail text across the session's bots. With blnByGraphics True
    ''' it measures in the grid's own font with GDI+ Graphics.MeasureString on a Graphics of this
    ''' control. Otherwise it uses a Segoe UI 10 font with TextRenderer, which is the path ResetGrid
    ''' takes. The two paths can give different widths for the same text, so results are only
    ''' comparable within one mode. Returns the Integer default 0 when mobjBots is Nothing.
    ''' </summary>
    Private Function GetLengthOfLongestDetail(Optional ByVal blnByGraphics As Boolean = False) As Integer

        Const strPROC As String = "GetLengthOfLongestDetail"

        Dim strMostLengthyString As String = String.Empty
        Dim objFont As Font = Nothing     ' base font

        If blnByGraphics Then

            ' The grid owns this font, so it is borrowed here and not disposed at PROC_EXIT.
            objFont = UcGrid1.Font
        Else
            objFont = New System.Drawing.Font("Segoe UI", 10)
        End If

        ' The font choice and this Graphics are made before On Error GoTo is set, so an exception
        ' in them goes to the caller instead of to PROC_ERR.
        Dim graphicsUserControl As Graphics = Me.CreateGraphics()

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' is pbjBots available
        If mobjBots Is Nothing Then

            ' don't propagate error

        Else
            ' start test
            GetLengthOfLongestDetail = 0

            ' FIXED: 20250402 - Replace CCollection with native .NET Bots Dictionary
            For Each objBot As CBot In mobjSession.Bots.Values

                ' Each bot's detail run state is turned into display text by the session, and the
                ' text with most characters is kept; the text is fetched a second time only when
                ' it wins.
                If mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail).Length > strMostLengthyString.Length Then
                    strMostLengthyString = mobjSession.FriendlyBotRunState_DetailText(objBot.BotRunState_Detail)
                End If

            Next

            If blnByGraphics Then

                ' MeasureString returns a fractional width, so Ceiling rounds it up to whole
                ' pixels, for example 123.2 to 124, keeping the column at least as wide as the
                ' text.
                GetLengthOfLongestDetail = CInt(Math.Ceiling(graphicsUserControl.MeasureString(strMostLengthyString, objFont).Width))
            Else
                ' TextRenderer already returns whole pixels, so Ceiling leaves this value as it
                ' is.
                GetLengthOfLongestDetail = CInt(Math.Ceiling(TextRenderer.MeasureText(strMostLengthyString, objFont).Width))
            End If
        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
PROC_EXIT:
        On Error Resume Next

        ' Only the font created in this function is disposed; disposing the grid's font here would
        ' leave the grid drawing with a disposed object.
        If Not blnByGraphics Then objFont.Dispose()
        objFont = Nothing
        ' The Graphics from CreateGraphics holds a device context of the control, so it is
        ' released on every path that reaches PROC_EXIT.
        graphicsUserControl.Dispose()
        graphicsUserControl = Nothing

        Exit Function

PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Function
    ''' <summary>
    ''' Works like GetLengthOfLongestBotName but over the nicknames in mobjQueueItems, returning 0
    ''' when that collection is Nothing. ResetGrid calls it only while the queue item column is
    ''' shown.
    ''' </summary>
    Private Function GetLengthOfLongestQueueItemName() As Integer

        Const strPROC As String = "GetLengthOfLongestQueueItemName"

        Dim strMostLengthyString As String = String.Empty
        Dim rectTextBox As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10) ' base font

        Dim strError As String = String.Empty

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR


        GetLengthOfLongestQueueItemName = 0

        ' is pbjBots available
        If mobjQueueItems Is Nothing Then

            ' don't propagate error

        Else

            For Each objQueueItem As CQueueItem In mobjQueueItems.Values

                If objQueueItem.Nickname.Length > strMostLengthyString.Length Then
                    strMostLengthyString = objQueueItem.Nickname
                End If

            Next

            rectTextBox = TextRenderer.MeasureText(strMostLengthyString, objFont)

            ' No padding is added to this width; ResetGrid's 100-pixel minimum is the only
            ' adjustment.
            GetLengthOfLongestQueueItemName = rectTextBox.Width

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
PROC_EXIT:
        On Error Resume Next

        objFont.Dispose()
        objFont = Nothing

        Exit Function

PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the pixel width of the longest friendly run-state text among the bots in mobjBots,
    ''' plus 10 pixels of padding. The session builds each text from the bot ID and run state, so
    ''' mobjSession must be set whenever mobjBots is; if it is not, the first lookup raises and
    ''' PROC_ERR logs it. Returns 0 when mobjBots is Nothing.
    ''' </summary>
    Private Function GetLengthOfLongestStatus() As Integer

        Const strPROC As String = "GetLengthOfLongestStatus"

        Dim strMostLengthyString As String = String.Empty
        Dim rectTextBox As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10) ' base font

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' is pbjBots available
        If mobjBots Is Nothing Then

            ' don't propagate error

        Else
            ' start test
            GetLengthOfLongestStatus = 0

            ' FIXED: 20250402 - Replace CCollection with native .NET Bots Dictionary
            For Each objBot As CBot In mobjBots.Values

                If mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState).Length > strMostLengthyString.Length Then
                    strMostLengthyString = mobjSession.FriendlyBotRunStateText(objBot.BotID, objBot.BotRunState)
                End If

            Next

            rectTextBox = TextRenderer.MeasureText(strMostLengthyString, objFont)

            ' Example: text measuring 73 pixels gives 83, which ResetGrid lifts to 100; text
            ' measuring 140 pixels gives 150.
            GetLengthOfLongestStatus = rectTextBox.Width + 10

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
PROC_EXIT:
        On Error Resume Next

        objFont.Dispose()
        objFont = Nothing

        Exit Function

PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Function
    ''' <summary>
    ''' Measures what the user-name column shows. A bot whose WindowsUser is the owner kind
    ''' contributes its WindowsUsername, a bot of the action kind contributes the localized
    ''' UC_BOTVIEW_GRID_ACTIVE text, and a bot of any other kind contributes nothing. Returns 0 when
    ''' mobjBots is Nothing.
    ''' </summary>
    Private Function GetLengthOfLongestUserName() As Integer

        Const strPROC As String = "GetLengthOfLongestUserName"

        Dim strMostLengthyString As String = String.Empty
        Dim rectTextBox As Size
        Dim objFont As New System.Drawing.Font("Segoe UI", 10) ' base font

        Dim strError As String = String.Empty

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        GetLengthOfLongestUserName = 0

        ' is pbjBots available
        If mobjBots Is Nothing Then

            ' don't propagate error

        Else

            ' FIXED: 20250402 - Replace CCollection with native .NET Bots Dictionary
            For Each objBot As CBot In mobjBots.Values

                ' Example: an owner bot whose user name has 5 characters and an action bot whose
                ' localized text has 6 leave the 6-character text to be measured, in either order
                ' of the two bots.
                If objBot.WindowsUser = genmWindowsUser.BotUser_Owner AndAlso objBot.WindowsUsername.Length > strMostLengthyString.Length Then
                    strMostLengthyString = objBot.WindowsUsername

                ElseIf objBot.WindowsUser = genmWindowsUser.BotUser_Action AndAlso mobjSession.Lang("UC_BOTVIEW_GRID_ACTIVE", genmLanguage.PrimaryLanguage).Length > strMostLengthyString.Length Then

                    strMostLengthyString = mobjSession.Lang("UC_BOTVIEW_GRID_ACTIVE", genmLanguage.PrimaryLanguage)

                End If

            Next

            rectTextBox = TextRenderer.MeasureText(strMostLengthyString, objFont)

            GetLengthOfLongestUserName = rectTextBox.Width

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
PROC_EXIT:
        On Error Resume Next

        objFont.Dispose()
        objFont = Nothing

        Exit Function

PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Function

    ''' <summary>When user sets Settings >>> View >>> Diagnostic Tools, respond to event</summary>
    ''' <param name="venmDiagnostMode"></param>
    Private Sub Handled_DiagnosticModeChanged(venmDiagnostMode As genmDiagToolsMode)

        ' Nothing happens when the mode is unchanged or mobjDiag is Nothing. In the second case
        ' the new mode is not stored either, so a later call with that same mode is still acted
        ' on.
        Const strPROC As String = "DiagnosticModeChanged"

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' does anything
        If venmDiagnostMode = mvenmDiagnosticToolsMode Then

            ' don't propagate error

        ElseIf mobjDiag Is Nothing Then

            ' don't propagate error

        Else

            ' store mode
            mblnDiagModeChanged = True
            ' The changed flag, the stored mode and the ID flag below are all set before
            ' UpdateBotView runs, so it sees them updated together.
            mvenmDiagnosticToolsMode = venmDiagnostMode

            ' IDs are shown in every diagnostic mode except DiagnosticsOff.
            If mvenmDiagnosticToolsMode = genmDiagToolsMode.DiagnosticsOff Then
                mblnShowId = False
            Else
                mblnShowId = True
            End If

            ' UpdateBotView rebuilds the view from the new flags, and Invalidate then queues a
            ' repaint of this control.
            UpdateBotView()
            Me.Invalidate()

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Sub
    ''' <summary>
    ''' Asks the queue item view to refresh itself. On Error Resume Next is in force from the first
    ''' statement, so PROC_ERR is never reached here and an error in RefreshQueueItem is skipped
    ''' without trace or report.
    ''' </summary>
    Private Sub HandleQueueItemEvent()
        Const strPROC As String = "HandleQueueItemEvent"

        ' use 'On Error Go To' found at Procedure end!
        On Error Resume Next

        ucQueueItemView1.RefreshQueueItem()

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Sub
    ''' <summary>
    ''' Disposes the scan-bots worker held in mobjScanBotsThread and clears the field, so a later
    ''' Nothing test finds no worker and a repeated call does nothing. As in HandleQueueItemEvent,
    ''' errors are skipped without report.
    ''' </summary>
    Private Sub HandleScanBotsComplete()
        Const strPROC As String = "HandleScanBotsComplete"

        ' use 'On Error Go To' found at Procedure end!
        On Error Resume Next

        If Not mobjScanBotsThread Is Nothing Then
            mobjScanBotsThread.Dispose()
            mobjScanBotsThread = Nothing
        End If

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Sub
    ''' <summary>
    ''' Ignored while the control is disabled. Otherwise it runs DoCmd_AddBotPrompt, then clears
    ''' mblnMouseDown and repaints; the flag is cleared only after the prompt returns.
    ''' </summary>
    Private Sub HandleAddButton_Clicked()
        Const strPROC As String = "HandleAddButton_Clicked"

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        If Not Me.Enabled Then
            ' don't propagate error

        Else

            DoCmd_AddBotPrompt()

            mblnMouseDown = False
            Me.Invalidate()

        End If

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description
        ' This handler prints the error before tracing it, the reverse of the order most
        ' procedures here use.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        Resume Next
    End Sub
    ''' <summary>
    ''' Finds which custom button was clicked by looking up mrectActiveButton_HotSpot in
    ''' mdicButtonNames. Only the name held in mstrRETURNTORUVIEW has an action, and any other name
    ''' is reported through MyPrintMsg. Ignored while the control is disabled.
    ''' </summary>
    Private Sub HandleCustomButton_Clicked()

        Const strPROC As String = "HandleCustomButton_Clicked"

        Dim strButtonName As String = String.Empty

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        If Not Me.Enabled Then
            ' don't propagate error

        Else

            ' When Custom detector "clicked" by user
            strButtonName = mdicButtonNames(mrectActiveButton_HotSpot)

            ' Select which action is to be taken
            If strButtonName = mstrRETURNTORUVIEW Then

                DoCmd_ReturnToRunningView()
            Else
                ' this is an Error  - queue another MsgBox()
                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unexpeced value for Button name -> " & strButtonName)
            End If

            ' The mouse flag is cleared and the control repainted after both the handled and the
            ' unexpected button name.
            mblnMouseDown = False
            Me.Invalidate()

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as one bot in mobjBots has an OwnerQueueItem, is not in the Instantiate
    ''' detail state and is not Killed, and the loop stops at that bot. It returns False when no bot
    ''' passes all three tests, an empty collection included. When tracing is on, entry is traced
    ''' here and exit at PROC_EXIT.
    ''' </summary>
    Private Function IsBotWithOwnerQueueItem() As Boolean     ' replace mblnBotView_ShowQueueItem
        Const strPROC As String = "IsBotWithOwnerQueueItem"

        Dim lngError As Integer
        Dim strError As String

        Dim blnResponse As Boolean = False

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' start test
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        ' FIXED: 20250402 - Replace CCollection with native .NET Bots Dictionary
        For Each objBot As CBot In mobjBots.Values

            ' any instantiate State is ignored
            If objBot.OwnerQueueItem Is Nothing Then

            ElseIf objBot.BotRunState_Detail = genmBotRunState_Detail.Instantiate Then

            ElseIf objBot.BotRunState = genmBotRunState.Killed Then

            Else
                blnResponse = True
                Exit For
            End If
        Next

        IsBotWithOwnerQueueItem = blnResponse

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If


        Exit Function

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        lngError = Err.Number
        strError = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
        Resume Next
    End Function
    ''' <summary>
    ''' Reports whether intBotID is among the BotIDs of mobjQueueItem, the queue item that
    ''' SetUpQueueItemView selects, so it answers False until that has run. A missing queue item, a
    ''' Nothing list or an empty list also give False and write a trace line. Example: with BotIDs
    ''' holding 3 and 7, it gives True for 7 and False for 5.
    ''' </summary>
    Private Function QueueItemContainsBotID(intBotID As Integer) As Boolean

        Const strPROC As String = "QueueItemContainsBotID"

        Dim lngError As Integer
        Dim strError As String

        Dim blnResponse As Boolean = False

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' start test
        QueueItemContainsBotID = False

        ' OrElse short-circuits, so BotIDs is read only once mobjQueueItem exists, and Count only
        ' once BotIDs exists.
        If mobjQueueItem Is Nothing OrElse mobjQueueItem.BotIDs Is Nothing OrElse mobjQueueItem.BotIDs.Count < 1 Then

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The QueueItem is NOTHING or list of QueueItem Bots is NOTHING or list of QueueItem Bots is empty", , , True, genmTraceLineColor.Begin)
                End If
            End If

            ' don't propagate error

        Else
            If mobjQueueItem.BotIDs.Contains(intBotID) Then blnResponse = True

            QueueItemContainsBotID = blnResponse

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Function


        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        lngError = Err.Number
        strError = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
        Resume Next

    End Function
    ''' <summary>
    ''' Adds the six grid columns in the order ID, queue item, bot, user name, status, details, with
    ''' headers from mobjSession.Lang and the fixed width constants. ResetGrid later adds the same
    ''' columns under the same keys with measured widths. Here the queue item and details columns
    ''' pass False as the fifth argument, while ResetGrid passes True for the queue item column.
    ''' </summary>
    Private Sub SetupGrid()

        Const strPROC As String = "SetupGrid"

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' add columns
        With UcGrid1
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOTID", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_ID, 10, True, True, False, 0, mstrCOLUMN_KEY_BOTID, CGridCol.menmTextAlignment.eAlignLeft)      ' ID
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_QUEUEITEM", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_QUEUEITEM, 10, True, False, False, 0, mstrCOLUMN_KEY_QUEUEITEM, CGridCol.menmTextAlignment.eAlignLeft)      ' QueueItem if mode is "All Bots" and "Queue Item Bots"
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOT", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_BOT, 10, True, True, False, 0, mstrCOLUMN_KEY_BOT, CGridCol.menmTextAlignment.eAlignLeft) ' BotName
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_USERNAME", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_USERNAME, 10, True, True, False, 0, mstrCOLUMN_KEY_USERNAME, CGridCol.menmTextAlignment.eAlignLeft)         ' Startup Mode or WindowUSer
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_STATUS", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_STATUS, 10, True, True, False, 0, mstrCOLUMN_KEY_STATUS, CGridCol.menmTextAlignment.eAlignLeft)      ' State
            .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_DETAILS", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_DETAIL, 10, True, False, False, 0, mstrCOLUMN_KEY_DETAILS, CGridCol.menmTextAlignment.eAlignLeft)     ' Detail

        End With

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)

        Resume Next
    End Sub
    ''' <summary>
    ''' Entering the all-bots view only sets mblnShowAddButton back to True, reversing what
    ''' SetUpQueueItemView sets; mobjQueueItem and the queue item view binding are left as they
    ''' were.
    ''' </summary>
    Private Sub SetUpAllBotsView()

        Const strPROC As String = "SetUpAllBotsView"

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' display the Grid
        mblnShowAddButton = True

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Sub
    ''' <summary>
    ''' Loads the queue item keyed by mintQueueItemID from mobjQueueItems into mobjQueueItem, binds
    ''' it to the queue item view, takes its nickname as header text and hides the Add Bot button.
    ''' The dictionary key is the ID as text, so ID 12 is looked up as "12".
    ''' </summary>
    Private Sub SetUpQueueItemView()

        Const strPROC As String = "SetUpQueueItemView"

        Dim lngError As Integer
        Dim strError As String

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        ' An ID below 1 is treated as unset, and together with a Nothing collection it leaves
        ' every field untouched.
        If mobjQueueItems Is Nothing OrElse mintQueueItemID < 1 Then
            ' exit if not properly initialized
            ' don't propagate error

        Else

            ' start test
            mobjQueueItem = CType(mobjQueueItems(mintQueueItemID.ToString), CQueueItem)

            ' display the QueueItem

            If mobjQueueItem Is Nothing Then
                ' mobjQueueItem is now Nothing, so QueueItemContainsBotID answers False, while the
                ' view keeps its earlier item and header; only this trace line records the failed
                ' lookup.
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "FAILED to obtain a reference to the CQueueItem object", , , True, genmTraceLineColor.Begin)
                    End If
                End If

            Else

                ' FIXED: 20250403 - Restore the QueueItem View
                With ucQueueItemView1
                    ' The item is assigned before RefreshQueueItem runs, so the refresh works on
                    ' the new item; HandleQueueItemEvent repeats the refresh on later queue item
                    ' events.
                    .QueueItem = mobjQueueItem
                    .RefreshQueueItem()
                End With
                mstrQueueItemHeaderText = mobjQueueItem.Nickname

                ' hide the "Add Bot" button
                mblnShowAddButton = False
                ' Cleared together with hiding the button, so the queue item view keeps no Add Bot
                ' hotspot from an earlier layout.
                mrectAddButtonHotspot = Nothing     ' reset value

            End If

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
        End If

        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        lngError = Err.Number
        strError = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
        Resume Next
    End Sub
    ''' <summary>
    ''' Nothing happens if enmBotView is already current. Otherwise the mode is stored, and the
    ''' queue item view is shown and enabled only in QueueItem_Bots mode. The setup for that mode
    ''' runs, then the resize handler lays out the columns again. It is called with Nothing for both
    ''' sender and event arguments, so it must not depend on them. A mode other than the two handled
    ''' ones runs no setup but still hides the queue item view and resizes.
    ''' </summary>
    Private Sub SwitchView(enmBotView As menmBotViewMode)

        Const strPROC As String = "SwitchView"

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR


        If mvenmBotViewMode = enmBotView Then
            ' don't propagate error
        Else

            mvenmBotViewMode = enmBotView

            With ucQueueItemView1
                .Visible = (mvenmBotViewMode = menmBotViewMode.QueueItem_Bots)
                .Enabled = (mvenmBotViewMode = menmBotViewMode.QueueItem_Bots)
            End With

            Select Case mvenmBotViewMode
                Case menmBotViewMode.All_Bots
                    SetUpAllBotsView()

                Case menmBotViewMode.QueueItem_Bots
                    SetUpQueueItemView()

            End Select

            ' redraw the Column Widths
            ucBotView_FTMgr_Resize(Nothing, Nothing)

        End If
        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        Dim lngError As Integer = Err.Number
        Dim strErrorMessage As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strErrorMessage)
        Resume Next
    End Sub
    ''' <summary>
    ''' Rebuilds the grid columns with widths measured from the current bots and queue items,
    ''' replacing the fixed widths SetupGrid uses for every column except ID. Nothing happens
    ''' without a session and its language engine, since every header comes from mobjSession.Lang.
    ''' </summary>
    Private Sub ResetGrid()


        Dim intMaxWidthStatus As Integer = 0
        Dim intMaxWidthDetail As Integer = 0
        Dim intMaxWidthQueueItem As Integer = 0

        Dim intMaxWidthName As Integer = 0
        Dim intMaxWidthUserName As Integer = 0

        Dim lngError As Integer
        Dim strError As String

        ' use 'On Error Go To' found at Procedure end!
        On Error GoTo PROC_ERR

        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then
        Else

            ' Autosize the Grid's Columns
            intMaxWidthUserName = GetLengthOfLongestUserName()
            ' While the queue item column is hidden its width stays 0 and the minimum below is
            ' skipped for it, so that column is added with width 0.
            If mblnShowQueueItem Then
                intMaxWidthQueueItem = GetLengthOfLongestQueueItemName()
            End If
            ' Example: a longest name measuring 45 pixels gives 85, which is lifted to 100 below;
            ' one measuring 150 pixels gives 190.
            intMaxWidthName = GetLengthOfLongestBotName() + 40       ' want a larger gap between Bots and its User (owner)
            intMaxWidthStatus = GetLengthOfLongestStatus()

            ' False picks the TextRenderer path, the same way the other widths in this method are
            ' measured.
            intMaxWidthDetail = GetLengthOfLongestDetail(False)

            ' sets initial values
            If mblnShowQueueItem AndAlso intMaxWidthQueueItem < 100 Then
                intMaxWidthQueueItem = 100
            End If
            ' Every shown column gets at least 100 pixels, so empty data or a measurement that
            ' returned 0 after an error still leaves a usable column.
            If intMaxWidthUserName < 100 Then
                intMaxWidthUserName = 100
            End If
            If intMaxWidthName < 100 Then
                intMaxWidthName = 100
            End If
            If intMaxWidthStatus < 100 Then
                intMaxWidthStatus = 100
            End If
            If intMaxWidthDetail < 100 Then
                intMaxWidthDetail = 100
            End If

            ' draw the Grid columns
            With UcGrid1
                ' The grid is reset before the six columns are added again, in the same order and
                ' under the same keys as in SetupGrid.
                .Reset()
                ' add columns
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOTID", genmLanguage.PrimaryLanguage), mintCOLUMN_WIDTH_ID, 10, True, True, False, 0, mstrCOLUMN_KEY_BOTID, CGridCol.menmTextAlignment.eAlignLeft)
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_QUEUEITEM", genmLanguage.PrimaryLanguage), intMaxWidthQueueItem, 10, True, True, False, 0, mstrCOLUMN_KEY_QUEUEITEM, CGridCol.menmTextAlignment.eAlignLeft)
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOT", genmLanguage.PrimaryLanguage), intMaxWidthName, 10, True, True, False, 0, mstrCOLUMN_KEY_BOT, CGridCol.menmTextAlignment.eAlignLeft)
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_USERNAME", genmLanguage.PrimaryLanguage), intMaxWidthUserName, 10, True, True, False, 0, mstrCOLUMN_KEY_USERNAME, CGridCol.menmTextAlignment.eAlignLeft)
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_STATUS", genmLanguage.PrimaryLanguage), intMaxWidthStatus, 10, True, True, False, 0, mstrCOLUMN_KEY_STATUS, CGridCol.menmTextAlignment.eAlignLeft)
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_DETAILS", genmLanguage.PrimaryLanguage), intMaxWidthDetail, 10, True, False, False, 0, mstrCOLUMN_KEY_DETAILS, CGridCol.menmTextAlignment.eAlignLeft)
            End With

        End If

        ' ---------------------------------------------------------------------------
        '   normal Exit &  error-handler
        ' ---------------------------------------------------------------------------
        '//////////////////////////////////////////////////////////////////////

PROC_EXIT:
        On Error Resume Next
        Exit Sub

        '//////////////////////////////////////////////////////////////////////
PROC_ERR:
        ' A failure here is resumed past, so the rebuild continues with the width values already
        ' held at that point.
        lngError = Err.Number
        strError = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
            End If
        End If

        ' MyPrintErr is the only call allowed to generate an error with propagation
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngError, strError)
        Resume Next
    End Sub

End Class
