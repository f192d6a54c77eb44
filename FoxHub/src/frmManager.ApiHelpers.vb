Imports DraroRa
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEnum

Partial Public Class frmManager

    ' The API's requests arrive on the listener's thread; through these the handler has the UI
    ' thread (Invoke) run the project's, queue's and form's work.
    Private Delegate Sub GetComputerNameCallback(ByVal strComputerName As String)
    Private Delegate Function OpenAProjectCallback() As Boolean
    Private Delegate Function GetDatabaseForAPIHandler() As CEngine_Database
    Private Delegate Function GetDatabaseForAPINoProjectSaveHandler() As CEngine_Database
    Private Delegate Function GetDatabaseForAPIWithoutProjectHandler() As CEngine_Database
    Private Delegate Function GetDatabaseForConvertHandler() As CEngine_Database
    Private Delegate Function ReadInTemplateHandler() As Boolean
    Private Delegate Sub SetDatabaseSettingsHandler(ByVal venmDataSourceType As genmDataSourceType)
    Private Delegate Sub SetDatabaseOptionalSettingsHandler()
    Private Delegate Function ParseDataHandler() As Boolean
    Private Delegate Sub BuildVariantTableHandler()
    Private Delegate Sub BuildCounterTableAndKeyConstraintsHandler()
    Private Delegate Function ConvertDatabaseHandler() As genmConvertErrorCode
    Private Delegate Function AddItemToQueueFromAPIHandler(ByVal objJob As CJob) As Boolean
    Private Delegate Function LoginUserHandler(ByVal strUsername As String, ByVal strPassword As String, ByVal strDomain As String) As Boolean
    Private Delegate Sub RemoveQueueItemFromCompletedQueueWithIDHandler(ByVal strQueueItemID As String)
    Private Delegate Sub ResendQueueItem(ByVal strQueueItemID As String)

    ''' <summary>
    ''' The application that announced itself (AddNewBotProject) is the one told when its queue
    ''' items are done.
    ''' </summary>
    Private Sub GetComputerNameFromAnnouncements(ByVal strComputerName As String)
        SetupAppAPIClient(strComputerName)
    End Sub

    ''' <summary>
    ''' Logs the user in as the login panel does: True when the user exists, is neither disabled
    ''' nor locked and the password is his. A hub waiting at its login goes on as signed in.
    ''' </summary>
    Private Function SubmitLoginCredentialsFromAPI(ByVal strUsername As String, ByVal strPassword As String, ByVal strDomain As String) As Boolean
        Dim intProfileID As Integer
        Try
            intProfileID = CInt(mobjSession.Core.AppSecurity.GetProfileIDFromUsername(mobjSession.Core.AppSecurity.DatabasePath, strUsername))
            If intProfileID <= 0 OrElse Not mobjUsers.ReadUser(intProfileID) Then Return False
            With mobjUsers.CurrentUser
                If .Disabled OrElse .Locked OrElse .Password <> strPassword Then Return False
            End With
            If mobjStartupMsg_Login IsNot Nothing Then mobjStartupMsg_Login_UserLogon(True, strUsername, intProfileID)
            Return True
        Catch ex As Exception
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes a completed queue item off the completed items that wait for their delete date.
    ''' </summary>
    Private Sub RemoveQueueItemFromCompletedQueueWithID(ByVal strQueueItemID As String)
        Dim objQueueItem As CQueueItem = mobjQueueItems.QueueItem(strQueueItemID)
        If objQueueItem Is Nothing Then Exit Sub
        objQueueItem.DeletQueueItemAfterTimeSpan = False
        mobjMgrConfig.SaveQueueItemDeleteDate(objQueueItem.QueueItemID, "")
    End Sub

    ''' <summary>
    ''' Runs the queue item's job again.
    ''' </summary>
    Private Sub ReQueueJobWithID(ByVal strQueueItemID As String)
        Dim objQueueItem As CQueueItem = mobjQueueItems.QueueItem(strQueueItemID)
        If objQueueItem Is Nothing Then Exit Sub
        ucRunningView_FTMgr1.DoCmd_StartSelectedProject(objQueueItem, False)
    End Sub

    ''' <summary>
    ''' The process's name, or "" for one that ended meanwhile (reading its name would raise, and
    ''' the constructor's Resume Next would then enter its "hub already running" branch).
    ''' </summary>
    Private Shared Function GetProcessName(ByVal objProcess As Process) As String
        Try
            Return objProcess.ProcessName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The home screen's fixed layout: its panel fills the master panel below the main toolbar.
    ''' </summary>
    Private Sub TMIS_Main_Constants()
        DoResize_Dashboard()
    End Sub

    ''' <summary>
    ''' The API's data job opens its database as the hub's own jobs do; Nothing when it won't open.
    ''' </summary>
    Private Function GetAPIJobDatabase(ByVal strPath As String, ByVal venmType As genmDataSourceType) As CEngine_Database
        Dim objDataEng As New CEngine_Database
        objDataEng.Diag = mobjDiag
        objDataEng.SessionSettings = mobjSession.SessionSettings
        objDataEng.GetDatabase(strPath, venmType, False, True, False)
        If Not objDataEng.IsOpen Then Return Nothing
        Return objDataEng
    End Function

    ''' <summary>
    ''' A converted API data file becomes an engine database (unless its template names another
    ''' output): the template's output file, else the data file's name with .mdb.
    ''' </summary>
    Private Sub SetAPIJobOutput(ByVal objImportTemplate As CImportTemplate)
        If objImportTemplate.OutputDatabaseType = genmOutputDatabaseType.odtUnknown Then objImportTemplate.OutputDatabaseType = genmOutputDatabaseType.ProjectDatabase
        If objImportTemplate.DatabaseOutfile = "" Then objImportTemplate.DatabaseOutfile = IO.Path.ChangeExtension(objImportTemplate.InputFile, ".mdb")
    End Sub

    Private Function ParseAPIJobData(ByVal objImportTemplate As CImportTemplate) As Boolean
        objImportTemplate.GetData(False)
        Return objImportTemplate.ParseData(objImportTemplate.OutData)
    End Function

End Class
