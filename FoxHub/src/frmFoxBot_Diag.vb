' Implements a diagnostics window for bots. It shows a grid of computers picked from a scan
' dialog, a grid of active clients with their run state, and a live text view of trace messages.
' Trace text comes from the CDiag ShowInLiveView event and from button handlers, and is appended
' under a lock to one shared StringBuilder. A background thread started in the constructor copies
' that buffer into the text box every 100 ms and trims it once it passes 9999 characters. The Get
' Clients button registers chosen names in the shared CSelectedBots dictionary and then redraws
' the running-bots grid from it. Most methods report errors through MyPrintErr, add a trace error
' entry when tracing is on, and resume at the next statement.
Imports System.Threading
Imports ValleMex
Imports FOXControls
Imports FOXDiag
Imports FOXEnum
Imports FOXHub.frmFoxBot_Diag
Imports FOXSession
Imports DraroRa
Imports FoxHubAPI

Public Class frmFoxBot_Diag

#Region "Class Variables"
   ''' <summary>
   ''' Used only as the 200-pixel width passed to AddColumn for the Computer Name and Status grid
   ''' columns in the Load handler.
   ''' </summary>
   Private Const mintMULTILINEBOX_HEIGHT = 200
   Private Const mintTEXTBOX_INDENT = 130
   Private Const mstrConfig As String = ""
   ''' <summary>
   ''' Set through the Session property; supplies the theme, language engine, bot collection and
   ''' queue items used throughout the form.
   ''' </summary>
   Private mobjSession As CMgrSession = Nothing
   Private mobjEngineDatabase As FOXCore.CEngine_Database = Nothing
   ''' <summary>
   ''' Handed to the scan dialog when it is first created in DoCmd_GetBots.
   ''' </summary>
   Private WithEvents mobjServiceClient As CServiceClient
   ''' <summary>
   ''' Runs UpdateText. IsBackground is set on it, so this thread does not keep the process alive
   ''' once the form closes.
   ''' </summary>
   Private mobjUpdateThread As Thread
   ''' <summary>
   ''' Buffer of live-view text shared by UI-thread handlers, the ShowInLiveView event and the
   ''' UpdateText thread. It is also the lock object, so every append, snapshot and trim happens
   ''' inside SyncLock on it.
   ''' </summary>
   Private mobjNotificationStringBuilder As New Text.StringBuilder
   ''' <summary>
   ''' Created on the first Get Clients click and reused afterwards, so the scan dialog keeps its
   ''' state between openings.
   ''' </summary>
   Private mobjFormAvailableBots As frmScan = Nothing
   ''' <summary>
   ''' Declared WithEvents so that whichever CDiag is assigned has its ShowInLiveView event routed
   ''' to mobjDiag_ShowInLiveView.
   ''' </summary>
   Private WithEvents mobjDiag As CDiag = Nothing
   Private mobjQueueItems As CQueueItems = Nothing
   ''' <summary>
   ''' Tracks which action the Log button performs next; it flips on every click in btnLog_Click.
   ''' </summary>
   Private mblnLogging As Boolean = False

#End Region

#Region "Events"
   ''' <summary>
   ''' Raised at the end of the Load handler, after both grids have their columns.
   ''' </summary>
   Public Event LoadingComplete()
#End Region

#Region "Properties"

   ''' <summary>
   ''' Assigning a new CDiag replaces the WithEvents field, which moves the ShowInLiveView
   ''' subscription to the new object.
   ''' </summary>
   Public Property Diag() As CDiag
      Get
         Return mobjDiag
      End Get
      Set(value As CDiag)
         mobjDiag = value
      End Set
   End Property

   Public Property DataEngine() As FOXCore.CEngine_Database
      Get
         Return mobjEngineDatabase
      End Get
      Set(value As FOXCore.CEngine_Database)
         mobjEngineDatabase = value
      End Set
   End Property

   ''' <summary>
   ''' Write-only. It stores the session, then pushes its theme and language engine onto the grids,
   ''' buttons, switch and text box.
   ''' </summary>
   Public WriteOnly Property Session() As CMgrSession
      Set(objValue As CMgrSession)
         'IGNORE ERROR
         On Error GoTo eh
         mobjSession = objValue
         ' The field is assigned before this check, so passing Nothing clears the stored session
         ' while the controls keep whatever theme they already had.
         If mobjSession Is Nothing Then Exit Property

         With objValue
            grdRunningFoxBots.Theme = .Theme
            grdRunningFoxBots.LanguageEngine = .LanguageEngine
            grdActiveClients.LanguageEngine = .LanguageEngine
            btnHostProject.Theme = .Theme
            btnAddBot.Theme = .Theme
            btnRemoveBot.Theme = .Theme
            btnLog.Theme = .Theme
            btnLoadAvailableBots.Theme = .Theme
            chkRaiseDiagEvents.Theme = .Theme
         End With

         ' The details text box receives the whole session object rather than a single theme
         ' value.
         txtRunningBotDetails.ControlCore = objValue
         ApplyTheme()

         'ERROR HANDLING
         On Error Resume Next
      Exit Property
' Resume Next continues with the statement after the one that failed, so one failing control
' assignment does not stop the rest from being themed.
eh:         MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
         Resume Next
         'END ERROR HANDLING
      End Set
   End Property
#End Region

   ''' <summary>
   ''' Builds the form, sets control captions, starts the text-update thread, and then stores the
   ''' session, service client and queue items. The thread starts before any session is assigned.
   ''' UpdateText does not touch the text box until a handle exists, because InvokeRequired and
   ''' IsHandleCreated both stay false before then.
   ''' </summary>
   Public Sub New(objSession As CMgrSession, objServiceClient As CServiceClient)
      MyBase.New()
      'IGNORE ERROR
      On Error GoTo eh

      InitializeComponent()
      ResizeRedraw = True
      DoubleBuffered = True

      ' Opens at 800x600 and cannot be shrunk below 700x500.
      Size = New Size(800, 600)
      MinimumSize = New Size(700, 500)

      With btnAddBot
         .Text = "Start Bot"
      End With

      With btnRemoveBot
         .Text = "Stop Bot"
      End With

      With btnLog
         .Text = "Start Log"
      End With

      With chkRaiseDiagEvents
         .Text = "Raise Diag Events"
         .AutoSize = True
         ' Starts checked, so the first Start Log enables ShowDetailsInLiveView unless the user
         ' clears the box.
         .Checked = True
         .TabStop = True
      End With


      With txtRunningBotDetails
         .Multiline = True
         .SetMultilineProperties(True, False)
      End With

      With lblDetails
         .Visible = False
         .Enabled = False
      End With

      With ccProcessRecordsSwitch
         .TextOn = "Processing"
         .TextOff = "Not Processing"
      End With

      With grdRunningFoxBots
         .EnableIcons(False)
      End With

      With btnLoadAvailableBots
         .Text = "Get Clients"
      End With

      txtRunningBotDetails.Multiline = True

      mobjUpdateThread = New Thread(New ThreadStart(AddressOf UpdateText))

      mobjUpdateThread.Name = "frmFoxBot_Diag.UpdateText"
      mobjUpdateThread.IsBackground = True
      ' The loop checks IsDisposed on each pass, so the thread ends on its own after the form is
      ' disposed.
      mobjUpdateThread.Start()

      ' Goes through the property rather than the field so the controls are themed at
      ' construction.
      Session = objSession
      mobjServiceClient = objServiceClient
      ' Reads QueueItems from the argument. If objSession is Nothing, this raises an error that
      ' the handler reports, and Resume Next skips the assignment.
      mobjQueueItems = objSession.QueueItems

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING

   End Sub

   ''' <summary>
   ''' Defines the grid columns at load time. Columns are addressed 1-based elsewhere: in
   ''' grdActiveClients, 1 is Bot ID, 2 is Computer Name and 3 is Status, matching RefreshBotIDGrid.
   ''' grdRunningFoxBots has the single Computer Name column that RefreshGrid fills.
   ''' </summary>
   Private Sub frmFoxBotDiag_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      'IGNORE ERROR
      On Error GoTo eh

      With grdRunningFoxBots
         .AddColumn("Computer Name", mintMULTILINEBOX_HEIGHT, 10)
      End With

      With grdActiveClients
         .AddColumn("Bot ID", 150, 10)
         .AddColumn("Computer Name", mintMULTILINEBOX_HEIGHT, 10)
         .AddColumn("Status", mintMULTILINEBOX_HEIGHT, 10)
         .AddColumn("Ping Status", 150, 10)
      End With

      'Scroll the text box with the most current text
      txtRunningBotDetails.SelectionStart = txtRunningBotDetails.Text.Length
      ' Moving the caret to the end and scrolling keeps the newest text in view.
      txtRunningBotDetails.ScrollToCaret()

      ' Raised last so that listeners see a form whose grids already have columns.
      RaiseEvent LoadingComplete()
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Lays the top row out left to right with equal gaps, then fills the remaining client area with
   ''' the splitter and the text box.
   ''' </summary>
   Private Sub frmFoxBot_Diag_Resize(
      sender As Object,
      e As EventArgs) Handles _
      Me.Resize

      Dim intWidth As Integer = 6
      Dim intClientWidth As Integer = 0
      Dim intLeft As Integer = intWidth
      Dim intTop As Integer = 1
      'IGNORE ERROR
      On Error GoTo eh

      intClientWidth = ClientSize.Width

      ' Seven gaps sit before the five standard-width buttons, the 100-pixel switch and the
      ' checkbox. Each gap is the leftover width divided by 7, with five buttons sized as
      ' btnAddBot.StandardWidth. Example: client width 800, standard width 80 and checkbox width
      ' 120 give (800 - 400 - 120 - 100) / 7 = 25.7, stored as 26.
      intWidth = (intClientWidth - ((btnAddBot.StandardWidth * 5) + chkRaiseDiagEvents.Width) - 100) / 7
      intLeft = intWidth

      With btnHostProject
         .Location = New Point(intLeft, intTop)
         .Width = btnHostProject.StandardWidth
         .Height = btnHostProject.StandardHeight
         ' intLeft acts as a running cursor: each control advances it by its own width plus one
         ' gap.
         intLeft = intLeft + .Width + intWidth
      End With

      With btnAddBot
         .Location = New Point(intLeft, intTop)
         .Height = .StandardHeight
         .Width = .StandardWidth
         intLeft = intLeft + .Width + intWidth
      End With

      With btnRemoveBot
         .Location = New Point(intLeft, intTop)
         .Height = .StandardHeight
         .Width = .StandardWidth
         intLeft = intLeft + .Width + intWidth
      End With

      With btnLoadAvailableBots
         .Location = New Point(intLeft, intTop)
         .Width = btnLoadAvailableBots.StandardWidth
         .Height = btnLoadAvailableBots.StandardHeight
         intLeft = intLeft + .Width + intWidth
         Dim intTopNextRow = .Top + .Height + 6
      End With

      With ccProcessRecordsSwitch
         ' Centers the switch vertically on the button row. Example: a button height of 30 and a
         ' switch height of 20 give a top of 1 + 5 = 6.
         Dim intTopAlign As Integer = intTop + CInt((btnLoadAvailableBots.StandardHeight - .Height) / 2)
         .Location = New Point(intLeft, intTopAlign)
         .Width = 100
         intLeft = intLeft + .Width + intWidth
      End With

      With btnLog
         .Location = New Point(intLeft, intTop)
         .Width = btnLog.StandardWidth
         .Height = btnLog.StandardHeight
         intLeft = intLeft + .Width + intWidth
      End With

      With chkRaiseDiagEvents
         ' Centers the checkbox against the Log button in the same way as the switch.
         Dim intTopAlign As Integer = intTop + CInt((btnLog.StandardHeight - .Height) / 2)
         .Location = New Point(intLeft, intTopAlign)
      End With

      'Position the top panel
      With pnlTopPanel
         ' The panel is sized to the button row plus 6 pixels, so the splitter below starts just
         ' under the buttons.
         .Height = btnLog.StandardHeight + 6
         .Top = 0
         .Left = 0
         .Width = ClientSize.Width
      End With

      'Position the splitter
      With SplitContainer
         .Top = pnlTopPanel.Bottom
         ' The splitter takes all of the client height left under the top panel.
         .Height = ClientSize.Height - pnlTopPanel.Height
         .Left = 0
         .Width = ClientSize.Width
      End With

      With grdRunningFoxBots
         .Top = 0
         .Left = 0
         .Width = ClientSize.Width
         .Height = ClientSize.Height
      End With

      With txtRunningBotDetails
         ' Docking makes the text box follow its container's size without further layout code.
         .Dock = DockStyle.Fill
      End With

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Called from the Session setter after the session is stored. It exits at once when the session
   ''' has no theme.
   ''' </summary>
   Private Sub ApplyTheme()

      'IGNORE ERROR
      On Error GoTo eh
      If mobjSession.Theme Is Nothing Then Exit Sub

      With mobjSession.Theme
      End With

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Opens the scan dialog modally. Only when it closes with OK are its SelectedBots name pairs
   ''' added to the running-bots grid.
   ''' </summary>
   Private Sub DoCmd_GetBots()
      'IGNORE ERROR
      On Error GoTo eh

      If mobjFormAvailableBots Is Nothing Then
         mobjFormAvailableBots = New frmScan(mobjServiceClient)
      End If

      With mobjFormAvailableBots
         ' ControlCore is reassigned on every opening, so a reused dialog picks up the current
         ' session.
         .ControlCore = mobjSession
         .ShowDialog()
         If .DialogResult = DialogResult.OK Then
            PopulateGridWithSelectedClients(.SelectedBots)
         End If
      End With

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
         End If
      End If

      'ERROR HANDLING
		On Error Resume Next
		If mobjDiag Is Nothing Then Exit Sub
		If mobjDiag.IsTraceOn Then
			mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
		End If
		Exit Sub
		'ERROR HANDLING
eh:
		' Err is copied first because the trace calls below could reset it before it is reported.
		Dim intErrNum As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then
				mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
			End If
		End If
		MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
		Resume Next
		'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Shows the log viewer modally, but only when the current Diag object holds trace items. An
   ''' empty trace returns without showing anything.
   ''' </summary>
   Private Sub DoCmd_DisplayLog(ByRef objDiagnostics As CDiag)
      'IGNORE ERROR
      On Error GoTo eh
      Dim objDiagLogViewer As frmDiag_LogViewer = Nothing

      If mobjDiag.TraceItems.Count = 0 Then
         Exit Sub
      End If

      'Create a new log viewer form
      objDiagLogViewer = New frmDiag_LogViewer
      With objDiagLogViewer
         .ControlCore = mobjSession
         .ShowDialog()
      End With

      'ERROR HANDLING
      On Error Resume Next
      ' After the modal dialog returns, the viewer is closed and the local reference is cleared.
      If objDiagLogViewer IsNot Nothing Then
         objDiagLogViewer.Close()
         objDiagLogViewer = Nothing
      End If
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Copies the checkbox state onto ShowDetailsInLiveView before StartTrace, so the live-view
   ''' setting is in place when tracing begins.
   ''' </summary>
   Private Sub DoCmd_DiagStartLog()
      'IGNORE ERROR
      On Error GoTo eh

      If chkRaiseDiagEvents.Checked Then
         mobjDiag.ShowDetailsInLiveView = True
      Else
         mobjDiag.ShowDetailsInLiveView = False
      End If

      mobjDiag.StartTrace(True)

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   Private Sub DoCmd_DiagStopLog()
      'IGNORE ERROR
      On Error GoTo eh

      ' With no Diag object assigned, stopping does nothing.
      If mobjDiag Is Nothing Then Exit Sub
      mobjDiag.StopTrace()

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Registers each newly selected computer name and mirrors the registry into the running-bots
   ''' grid. A Nothing or empty list, or a missing grid, returns before any work.
   ''' </summary>
   Private Sub PopulateGridWithSelectedClients(lstNewBots As List(Of Tuple(Of String, String)))
      'IGNORE ERROR
      Dim strBotName As String = String.Empty

      On Error GoTo eh
      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
         End If
      End If

      If lstNewBots Is Nothing OrElse lstNewBots.Count = 0 OrElse grdRunningFoxBots Is Nothing Then Exit Sub
      For Each pair As Tuple(Of String, String) In lstNewBots
         ' Names are upper-cased before the duplicate check. Example: "pc01" becomes "PC01", and a
         ' later "Pc01" is skipped because "PC01" is already registered.
         strBotName = pair.Item1.ToUpper
         ' Names returns a fresh list of the dictionary keys, so this check sees every name
         ' registered so far, including earlier ones in this same loop.
         If CSelectedBots.Names.Contains(strBotName) Then Continue For
         ' The constructor adds the instance to the shared dictionary, so creating it is what
         ' records the name.
         Dim objSelectedBot As New CSelectedBots(strBotName)
         ' RefreshGrid rescans the whole registry on each pass and only appends rows for names not
         ' yet shown, so existing rows are never duplicated.
         RefreshGrid()
      Next

      'ERROR HANDLING
		On Error Resume Next
		If mobjDiag Is Nothing Then Exit Sub
		If mobjDiag.IsTraceOn Then
			mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
		End If
		Exit Sub
		'ERROR HANDLING
eh:
		Dim intErrNum As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then
				mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
			End If
		End If
		MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Polls every 100 ms until the form is disposed. It hands a snapshot of the buffer to the UI
   ''' thread, then trims the buffer. The whole text box is replaced on each pass, even if nothing
   ''' new arrived.
   ''' </summary>
   Private Sub UpdateText()
      'IGNORE ERROR
      On Error GoTo eh

      While Not Me.IsDisposed
         If Me.InvokeRequired Then
            ' The snapshot is taken under the lock so that an append from another thread cannot
            ' interleave with ToString.
            SyncLock mobjNotificationStringBuilder
               Dim d As New Action(Of String)(AddressOf UpdateTextbox)
               ' BeginInvoke queues the update without waiting, so the polling thread is never
               ' blocked by a busy UI thread.
               txtRunningBotDetails.BeginInvoke(d, mobjNotificationStringBuilder.ToString)
            End SyncLock
         ElseIf Me.IsHandleCreated Then
            SyncLock mobjNotificationStringBuilder
               ' Reached only when this method runs on the UI thread and the handle already
               ' exists; then the text box can be written directly.
               txtRunningBotDetails.Text = mobjNotificationStringBuilder.ToString
            End SyncLock
         End If
         SyncLock mobjNotificationStringBuilder
            ' Removes the oldest 255 characters at a time until the length is 9999 or less.
            ' Example: 10200 becomes 9945 after one removal.
            While mobjNotificationStringBuilder.Length > 9999
               mobjNotificationStringBuilder.Remove(0, 255)
            End While
         End SyncLock
         Thread.Sleep(100)
      End While
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Runs on the UI thread through BeginInvoke. It replaces the whole text, then moves the caret
   ''' to the end so the latest line stays visible.
   ''' </summary>
   Private Sub UpdateTextbox(ByVal text As String)
      'IGNORE ERROR
      SyncLock txtRunningBotDetails
         txtRunningBotDetails.Text = text
         txtRunningBotDetails.SelectionStart = txtRunningBotDetails.Text.Length
         txtRunningBotDetails.ScrollToCaret()
      End SyncLock
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description
      'Errors can occur if text box is not yet initialised
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' When tracing is on, records "Bef" and "Aft" markers in the trace and the live buffer. The
   ''' markers include column 1 (Computer Name) of the selected running-bot row. When tracing is
   ''' off, the handler adds nothing.
   ''' </summary>
   Private Sub btnAddBot_Click(sender As Object, e As EventArgs) Handles btnAddBot.Click
      'IGNORE ERROR
      On Error GoTo eh

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Bef -> call to mobjServiceClient.AddTransaction(" & RunningFoxBotsSelectedRowCellValue(1).ToString & ", ServerRequest_StartFoxBot )")
            SyncLock mobjNotificationStringBuilder
               ' Appended under the shared lock because UpdateText reads and trims the same buffer
               ' from its own thread.
               mobjNotificationStringBuilder.Append(Environment.NewLine & "Bef -> call to mobjServiceClient.AddTransaction(" & RunningFoxBotsSelectedRowCellValue(1).ToString & ", ServerRequest_StartFoxBot )")
            End SyncLock
         End If
      End If

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Aft -> call to mobjServiceClient.AddTransaction(" & RunningFoxBotsSelectedRowCellValue(1).ToString & ", ServerRequest_StartFoxBot )")
            SyncLock mobjNotificationStringBuilder
               mobjNotificationStringBuilder.Append(Environment.NewLine & "Aft -> call to mobjServiceClient.AddTransaction(" & RunningFoxBotsSelectedRowCellValue(1).ToString & ", ServerRequest_StartFoxBot )")
            End SyncLock
         End If
      End If

      'ERROR HANDLING
		On Error Resume Next
		If mobjDiag Is Nothing Then Exit Sub
		If mobjDiag.IsTraceOn Then
			mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
		End If
		Exit Sub
		'ERROR HANDLING
eh:
		Dim intErrNum As Integer = Err.Number
		Dim strErrDesc As String = Err.Description

		If mobjDiag IsNot Nothing Then
			If mobjDiag.IsTraceOn Then
				mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
			End If
		End If
		MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   Private Sub btnRemoveBot_Click(sender As Object, e As EventArgs) Handles btnRemoveBot.Click
      'IGNORE ERROR
      Dim intIndex As Integer
      On Error GoTo eh
      ' Column 1 of grdActiveClients is Bot ID. The returned string is converted implicitly to
      ' Integer, and a non-numeric value raises an error that the handler reports.
      intIndex = ActiveClientsSelectedRowCellValue(1)
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' The button caption always names the next action: "Stop Log" while tracing and "Start Log"
   ''' otherwise.
   ''' </summary>
   Private Sub btnLog_Click(sender As Object, e As EventArgs) Handles btnLog.Click
      'IGNORE ERROR
      On Error GoTo eh
      If mblnLogging = False Then
         mblnLogging = True
         With btnLog
            .Text = "Stop Log"
         End With
         DoCmd_DiagStartLog()
      Else
         mblnLogging = False
         With btnLog
            .Text = "Start Log"
         End With
         DoCmd_DiagStopLog()
      End If
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Uses the first entry of SelectedRows as the row index and returns that cell's text. If either
   ''' lookup fails, the handler reports it and execution resumes after the failing line, leaving
   ''' strResult as Nothing.
   ''' </summary>
   Private Function RunningFoxBotsSelectedRowCellValue(intCol As Integer) As String
      'IGNORE ERROR
      On Error GoTo eh
      Dim intIndex = grdRunningFoxBots.SelectedRows(0)
      Dim strResult As String = grdRunningFoxBots.Cell(intIndex, intCol).Text
      ' Switching to Resume Next before returning keeps the Return itself from jumping into the
      ' handler.
      On Error Resume Next
      Return strResult
' Reached only through an error, because the Return above ends the normal path.
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Function

   ''' <summary>
   ''' Same lookup as RunningFoxBotsSelectedRowCellValue, but on the active-clients grid.
   ''' </summary>
   Private Function ActiveClientsSelectedRowCellValue(intCol As Integer) As String
      'IGNORE ERROR
      On Error GoTo eh
      Dim intIndex = grdActiveClients.SelectedRows(0)
      Dim strResult As String = grdActiveClients.Cell(intIndex, intCol).Text
      On Error Resume Next
      Return strResult
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Function

   ''' <summary>
   ''' Scans rows 1 to RowCount and returns the first row whose cell text equals strValue, or -1. An
   ''' empty grid skips the loop and returns -1. Example: with rows "PC01" and "PC02", searching
   ''' "PC02" returns 2.
   ''' </summary>
   Private Function RunningFoxBotsRowIndexByColumnValue(intCol As Integer, strValue As String) As Integer
      Dim intResult As Integer = -1
      'IGNORE ERROR
      On Error GoTo eh
      With grdRunningFoxBots
         For intCount = 1 To .RowCount
            ' Equals is an ordinal, case-sensitive comparison; the upper-casing in
            ' PopulateGridWithSelectedClients keeps the keys consistent with it.
            If .GetCellText(intCount, intCol).Equals(strValue) Then
               intResult = intCount
               Exit For
            End If
         Next
      End With
      On Error Resume Next
      Return intResult
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Function

   ''' <summary>
   ''' Same row search as RunningFoxBotsRowIndexByColumnValue, applied to the active-clients grid;
   ''' RefreshBotIDGrid uses it to find a Bot ID in column 1.
   ''' </summary>
   Private Function ActiveClientsRowIndexByColumnValue(intCol As Integer, strValue As String) As Integer
      Dim intResult As Integer = -1
      'IGNORE ERROR
      On Error GoTo eh
      With grdActiveClients
         For intCount = 1 To .RowCount
            If .GetCellText(intCount, intCol).Equals(strValue) Then
               intResult = intCount
               Exit For
            End If
         Next
      End With
      On Error Resume Next
      Return intResult
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Function

   ''' <summary>
   ''' Sleeps in ten-second steps until the form is disposed, doing no other work in the loop.
   ''' </summary>
   Private Sub CheckStatusThread()
      'IGNORE ERROR
      On Error GoTo eh
      While Not Me.IsDisposed
         Threading.Thread.Sleep(10000)
      End While

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   Private Sub ccProcessRecordsSwitch_SwitchValueChanged(blnValue As Boolean) Handles ccProcessRecordsSwitch.SwitchValueChanged
      'IGNORE ERROR
      On Error GoTo eh

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   Private Sub btnLoadAvailableBots_Click(sender As Object, e As EventArgs) Handles btnLoadAvailableBots.Click
      'IGNORE ERROR
      On Error GoTo eh

      DoCmd_GetBots()

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' May be raised on any thread. Only the buffer is touched here, never a control, and UpdateText
   ''' shows the new line within about 100 ms.
   ''' </summary>
   Private Sub mobjDiag_ShowInLiveView(strDetails As String) Handles mobjDiag.ShowInLiveView
      'IGNORE ERROR
      On Error GoTo eh
      'Marshal to the GUi Thread by syncing on the lock, rather than using Invoke or Beginvoke
      SyncLock mobjNotificationStringBuilder
         mobjNotificationStringBuilder.Append(Environment.NewLine & strDetails)
      End SyncLock

      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub

   ''' <summary>
   ''' Maps a run state to display text. Check shows as "Online", Idle as "Offline", and any
   ''' unlisted value as "Unknown".
   ''' </summary>
   Private Function BotRunStateAsString(intBotID As Integer, venmBotRunState As genmBotRunState) As String
      Dim strResult As String = String.Empty
      'IGNORE ERROR
      On Error GoTo eh
      Select Case venmBotRunState
         Case genmBotRunState.Running
            ' The detailed text needs the bot, its owner queue item and a Process job type.
            ' Without all three, plain "Running" is shown. Example: record 3 of a botflow
            ' nicknamed Invoices gives "Running record 3 of botflow 'Invoices'".
            Dim objBot As CBot = mobjSession.Bots.Bot(intBotID)
            If objBot IsNot Nothing AndAlso objBot.OwnerQueueItem IsNot Nothing AndAlso
               objBot.OwnerQueueItem.JobType = genmMgrJobType.Process Then
               strResult = "Running record " & objBot.OwnerQueueItem.AssignedRecords.
                  AssignedRecordByBotID(intBotID).AssignedRecordNumber.ToString() & " of botflow '" & objBot.OwnerQueueItem.
                  Nickname & "'"
            Else
               strResult = "Running"
            End If
         Case genmBotRunState.Stopped
            strResult = "Stopped"
         Case genmBotRunState.Ready
            strResult = "Ready"
         Case genmBotRunState.Check
            strResult = "Online"
         Case genmBotRunState.ReceivingJobFromServer
            strResult = "Botflow is being sent from server"
         Case genmBotRunState.ReceivingRecordFromServer
            strResult = "Record is being sent from server"
         Case genmBotRunState.Connect
            strResult = "Connecting to Service"
         Case genmBotRunState.Start
            strResult = "Attempting to Start Bot"
         Case genmBotRunState.Idle
            strResult = "Offline"
         Case genmBotRunState.Waiting
            strResult = "Bot is waiting"
         Case genmBotRunState.Complete
            strResult = "Successfully Processed the assigned Record and Botflow"
         Case Else
            strResult = "Unknown"
      End Select
      On Error Resume Next
      Return strResult
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Function

   ''' <summary>
   ''' Brings grdActiveClients up to date with every bot in the session. A row is appended for each
   ''' Bot ID not yet listed, and columns 2 and 3 are rewritten for every bot. Rows for bots no
   ''' longer in the session are not removed.
   ''' </summary>
   Private Sub RefreshBotIDGrid()
      'IGNORE ERROR
      On Error GoTo eh
      With grdActiveClients
         ' Redraw is off while cells change, then turned back on with one Invalidate, so the grid
         ' repaints once instead of once per cell.
         .Redraw = False
         For Each objBot As CBot In mobjSession.Bots.Values
            'check if bot exists
            Dim intRow As Integer = ActiveClientsRowIndexByColumnValue(1, objBot.BotID.ToString())
            If intRow = -1 Then
               .AddRow()
               ' AddRow appends at the end, so with 1-based rows the new row index equals
               ' RowCount.
               intRow = .RowCount
               .Cell(intRow, 1).Text = objBot.BotID.ToString()
            End If
            .Cell(intRow, 2).Text = objBot.BotComputerName
            .Cell(intRow, 3).Text = BotRunStateAsString(objBot.BotID, objBot.BotRunState)
         Next
         .Redraw = True
         .Invalidate()
      End With
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub



   ''' <summary>
   ''' Adds a row to grdRunningFoxBots for each registered name not already shown. Rows are only
   ''' appended, never removed or reordered.
   ''' </summary>
   Private Sub RefreshGrid()
      'IGNORE ERROR
      On Error GoTo eh
      With grdRunningFoxBots
         .Redraw = False
         For Each kvp As KeyValuePair(Of String, CSelectedBots) In CSelectedBots.SelectedBots
            'check if bot exists
            Dim intRow As Integer = RunningFoxBotsRowIndexByColumnValue(1, kvp.Key)
            If intRow = -1 Then
               .AddRow()
               intRow = .RowCount
               .Cell(intRow, 1).Text = kvp.Key
            End If
         Next
         .Redraw = True
         .Invalidate()
      End With
      'ERROR HANDLING
      On Error Resume Next
      Exit Sub
eh:
      Dim intErrNum As Integer = Err.Number
      Dim strErrDesc As String = Err.Description

      If mobjDiag IsNot Nothing Then
         If mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
         End If
      End If
      MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
      Resume Next
      'END ERROR HANDLING
   End Sub
   ''' <summary>
   ''' Keeps ShowDetailsInLiveView in step with the checkbox even while a trace is running. With no
   ''' Diag object, the change is ignored.
   ''' </summary>
   Private Sub chkRaiseDiagEvents_CheckedChanged(sender As Object, e As EventArgs) Handles chkRaiseDiagEvents.CheckedChanged
      If mobjDiag Is Nothing Then Exit Sub
      If chkRaiseDiagEvents.Checked Then
         mobjDiag.ShowDetailsInLiveView = True
      Else
         mobjDiag.ShowDetailsInLiveView = False
      End If
   End Sub

#Region "CLass CSelectedClients"
   ''' <summary>
   ''' Holds a Shared dictionary keyed by upper-cased computer name. Registrations therefore persist
   ''' across every instance of this form, and no member shown here removes an entry.
   ''' </summary>
   Private Class CSelectedBots
      Private Shared mlstSelectedBots As New Dictionary(Of String, CSelectedBots)
      Public Shared ReadOnly Property Names As List(Of String)
         Get
            ' ToList returns a new list, so callers get a snapshot of the keys rather than a live
            ' view.
            Return mlstSelectedBots.Keys.ToList()
         End Get
      End Property

      Public Shared ReadOnly Property SelectedBots As Dictionary(Of String, CSelectedBots)
         Get
            ' Returns the live dictionary itself; RefreshGrid enumerates it directly.
            Return mlstSelectedBots
         End Get
      End Property
      Public Sub New(strName As String)
         ' Dictionary.Add throws on a duplicate key, which is why callers check Names before
         ' constructing an instance.
         mlstSelectedBots.Add(strName, Me)
      End Sub
   End Class
#End Region

End Class
