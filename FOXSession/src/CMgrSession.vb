Imports FOXHubAlerts
Imports FOXTokens

''' <summary>
''' The hub's session: a session (language, user, settings, licence helper, run settings, targets)
''' that also holds the hub's bots, jobs, queue items, schedule items and triggers, their threads,
''' the listener and service client that reach the bots, the configuration store (FTManager.mdb)
''' and the alert e-mail account. Once the session has started (behind the licence check), the hub
''' listens for its bots and its queue and trigger threads run.
''' </summary>
Public Class CMgrSession
    Inherits CSession
    Implements ISession

    Private ReadOnly mobjMgrConfig As New CMgrConfig
    Private ReadOnly mobjBots As New CBots
    Private ReadOnly mobjJobs As New CJobs
    Private ReadOnly mobjQueueItems As New CQueueItems
    Private ReadOnly mobjScheduleItems As New CScheduleItems
    Private ReadOnly mobjTriggerItems As New CTriggerItems
    Private ReadOnly mobjQueueItemsThread As New CQueueItemsThread
    Private ReadOnly mobjTriggerItemsThread As New CTriggerItemsThread
    Private ReadOnly mobjHubListener As New CHubListener
    Private ReadOnly mobjEmailAccount As New CEmailAlert
    Private ReadOnly mobjServiceClient As New CServiceClient
    Private mblnHubStarted As Boolean
    Private mobjSchedulerThread As CScheduleThread
    Private mblnSuppressMessages As Boolean

    ''' <summary>The hub's help articles are in the help file the hub sets as MgrHelpFilePath.</summary>
    Public Shadows Sub ShowHelp(ByVal strArticleName As String)
        HelpFilePath = gstrMgrHelpFilePath
        MyBase.ShowHelp(strArticleName)
    End Sub

    Public Sub New(ByVal objDiag As CDiag)
        MyBase.New()
        Me.Diag = objDiag
        mobjMgrConfig.Diag = objDiag
        mobjMgrConfig.Bots = mobjBots
        mobjMgrConfig.EmailAccount = mobjEmailAccount
        mobjHubListener.Diag = objDiag
        mobjServiceClient.Diag = objDiag
        mobjServiceClient.Bots = mobjBots
        MyBase.ServiceClient = mobjServiceClient
    End Sub

#Region "Properties"
    Public ReadOnly Property MgrConfig As CMgrConfig
        Get
            Return mobjMgrConfig
        End Get
    End Property

    Public ReadOnly Property Bots As CBots
        Get
            Return mobjBots
        End Get
    End Property

    Public ReadOnly Property Jobs As CJobs
        Get
            Return mobjJobs
        End Get
    End Property

    Public ReadOnly Property QueueItems As CQueueItems
        Get
            Return mobjQueueItems
        End Get
    End Property

    Public ReadOnly Property ScheduleItems As CScheduleItems
        Get
            Return mobjScheduleItems
        End Get
    End Property

    Public ReadOnly Property TriggerItems As CTriggerItems
        Get
            Return mobjTriggerItems
        End Get
    End Property

    Public ReadOnly Property QueueItemsThread As CQueueItemsThread
        Get
            Return mobjQueueItemsThread
        End Get
    End Property

    Public ReadOnly Property TriggerItemsThread As CTriggerItemsThread
        Get
            Return mobjTriggerItemsThread
        End Get
    End Property

    Public Property SchedulerThread As CScheduleThread
        Get
            Return mobjSchedulerThread
        End Get
        Set(value As CScheduleThread)
            mobjSchedulerThread = value
        End Set
    End Property

    ''' <summary>
    ''' The listener for the bots' calls to the hub.
    ''' </summary>
    Public ReadOnly Property HubListener As CHubListener
        Get
            Return mobjHubListener
        End Get
    End Property

    Public Shadows ReadOnly Property ServiceClient As CServiceClient
        Get
            Return mobjServiceClient
        End Get
    End Property

    Public ReadOnly Property MgrListener As CQueueItemsThread
        Get
            Return mobjQueueItemsThread
        End Get
    End Property

    Public ReadOnly Property EmailAccount As CEmailAlert
        Get
            Return mobjEmailAccount
        End Get
    End Property

    Public ReadOnly Property EngineTokens As CEngine_Tokens
        Get
            Return Engine_Tokens
        End Get
    End Property

    Public ReadOnly Property RunSettings As CRunSettings
        Get
            Return Run.RunSettings
        End Get
    End Property

    Public ReadOnly Property Target_Images As FOXTechImages.CTarget_Images
        Get
            Return Target.Target_Images
        End Get
    End Property

    ''' <summary>
    ''' While True (reloading stored queue items), no message box asks the user anything.
    ''' </summary>
    Public Property SuppressMessages As Boolean
        Get
            Return mblnSuppressMessages
        End Get
        Set(value As Boolean)
            mblnSuppressMessages = value
        End Set
    End Property

    ''' <summary>
    ''' True when the alert account is set to send alerts.
    ''' </summary>
    Public ReadOnly Property SendAlerts As Boolean
        Get
            Return mobjEmailAccount.SendAlerts AndAlso mobjEmailAccount.AlertsTo <> ""
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Starts the session; when it starts, the hub begins to listen for its bots and to run its
    ''' queue and trigger threads.
    ''' </summary>
    Public Shadows Function StartSession(ByRef strSplashScreenMessage As String, ByRef venmStartupStep As menmStartupStep, ByRef objRecordSet As DAO.Recordset) As Boolean Implements ISession.StartSession
        If Not MyBase.StartSession(strSplashScreenMessage, venmStartupStep, objRecordSet) Then Return False
        If Not mblnHubStarted Then
            mobjHubListener.Initialize()
            mobjQueueItemsThread.StartThread(Diag, mobjQueueItems, mobjBots, mobjServiceClient)
            mobjTriggerItemsThread.Win32Helper = FTWin32Helper
            mobjTriggerItemsThread.StartThread(Diag, mobjTriggerItems, mobjServiceClient)
            mblnHubStarted = True
        End If
        Return True
    End Function

    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        If mblnHubStarted Then
            mobjQueueItemsThread.StopThread()
            mobjTriggerItemsThread.StopThread()
            mobjHubListener.Dispose()
            mblnHubStarted = False
        End If
        MyBase.Dispose(blnDisposing)
    End Sub

    ''' <summary>
    ''' The bot's run state as the hub's views show it.
    ''' </summary>
    Public Function FriendlyBotRunStateText(ByVal intBotID As Integer, ByVal venmBotRunState As genmBotRunState) As String
        Return FriendlyEnumText([Enum].GetName(GetType(genmBotRunState), venmBotRunState))
    End Function

    Public Function FriendlyBotRunState_DetailText(ByVal venmDetail As genmBotRunState_Detail) As String
        Return FriendlyEnumText([Enum].GetName(GetType(genmBotRunState_Detail), venmDetail))
    End Function

    Private Shared Function FriendlyEnumText(ByVal strName As String) As String
        If strName Is Nothing Then Return ""
        If strName.EndsWith("_RunTab") Then strName = strName.Substring(0, strName.Length - 7)
        Return System.Text.RegularExpressions.Regex.Replace(strName.Replace("_", " "), "([a-z])([A-Z0-9])", "$1 $2")
    End Function

    ''' <summary>
    ''' Whether objProject's botflow is among the licence's published botflows with no changes that
    ''' need publishing (the hub asks about the project it queues, not the session's own).
    ''' </summary>
    Public Overloads Function IsBotFlowPublished(ByVal objProject As CProject) As Boolean
        If objProject Is Nothing OrElse LicenseActivationHelper Is Nothing Then Return False
        If LicenseActivationHelper.BotflowCount <= 0 OrElse objProject.Publish.CurrentBotflowID = 0 Then Return False
        For Each objInfo In LicenseActivationHelper.Botflows
            If objInfo.BotflowID = objProject.Publish.CurrentBotflowID Then Return Not objProject.Publish.RequiresPublishing
        Next
        Return False
    End Function

    ''' <summary>
    ''' Mails strMessage to the alert addresses when alerts are on; False when it could not be sent.
    ''' </summary>
    Public Function SendAlert(ByVal strMessage As String) As Boolean
        Dim strErrMsg As String = ""
        If Not SendAlerts Then Return False
        Try
            Dim objMessage As New CEmailMessage With {.Diag = Diag}
            With mobjEmailAccount
                Dim strPassword As String = If(.RequireAuth AndAlso Core IsNot Nothing, Core.Encryption.Decrypt(.Password), "")
                If Not objMessage.InitializeEmail(.SMTPServer, .Email, strPassword, CInt(Val(.SMTPPort)), .SMTPSSL, .Letter, .DisplayName, .Email,
                                                  .AlertsTo, .AlertsCC, "", genmEmailActionPriority.Normal, "FoxHub alert", strMessage,
                                                  genmEmailActionFormat.PlainText, strErrMsg) Then Return False
            End With
            Return objMessage.SendEmail(strErrMsg)
        Catch ex As Exception
            modDiag.MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the alert for a bot whose automation went down.
    ''' </summary>
    Public Sub HandleBotAlerts(ByVal venmBotRunState As genmBotRunState, ByVal venmDetail As genmBotRunState_Detail, ByVal strBotName As String, ByVal intBotID As Integer)
        SendAlert(strBotName & " (" & intBotID.ToString & "): " & FriendlyBotRunStateText(intBotID, venmBotRunState) & " - " & FriendlyBotRunState_DetailText(venmDetail))
    End Sub

    ''' <summary>
    ''' Shows an import's error as the session's error.
    ''' </summary>
    Public Sub Handle_SessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
        If Not mblnSuppressMessages Then SessionError(strMsg, strMsgTitle, intErrNum, intFlags)
    End Sub
#End Region

End Class
