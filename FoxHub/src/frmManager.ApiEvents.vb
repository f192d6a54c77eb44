Imports FoxHubAPI

Imports FOXCore
Imports FOXDiag
Imports FOXEncrypt
Imports FOXEnum
Imports FOXLanguage
Imports FOXProject
Imports GalvaTor
Imports MibeVik
Imports FOXTechHllapi
Imports FOXTechFTP
Imports FOXTechPDF
Imports DraroRa
Imports FOXTechSlack
Imports LandeZa
Imports FOXTimer
Imports IxsaZo
Imports FOXWin32
Imports FOXSession
Imports FOXControls

Partial Public Class frmManager
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handler for every transaction the API listener raises. It branches on e.TransactionType,
    ''' reads its inputs by position from e.Parameters, and answers by assigning an Object array to
    ''' e.Response. In most branches element 0 is the executable version string and element 1 is the
    ''' result. Work that touches the form, the queue or the project loader goes through Me.Invoke,
    ''' which runs the delegate on the form's UI thread and blocks until it returns, so this handler
    ''' can wait on each step's result in order. A transaction type not handled below leaves
    ''' e.Response untouched.
    ''' </summary>
    Private Sub mobjAPIListener_APIEvent(ByVal sender As Object, ByVal e As FoxHubAPI.APIEventArgs) Handles mobjAPIListener.APIEvent
        Dim intThreadID As Integer
        Dim objData() As Object
        Dim blnAfterTaskProject As Boolean = False

        ' The managed thread ID is captured once so that every trace line written by this call can
        ' be tied to the same thread. Error traces inside the branches pass -1 instead of this ID.
        intThreadID = System.Threading.Thread.CurrentThread.ManagedThreadId

        Try
            ' Tracing is guarded twice: the diagnostics object may not exist, and even when it
            ' does, entries are only built while IsTraceOn is True. Every trace call in the method
            ' follows this pattern, so string building for traces costs nothing when tracing is
            ' off.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, Nothing, Nothing, intThreadID)
                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Transaction Type ->" & e.TransactionType.ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
            End If
            ' Each Case declares its own locals, such as objTransactionObject, intSubError and
            ' strSubError, inside the Case block. That lets several branches reuse the same names
            ' without clashing. The shared objData array is sized per branch with ReDim before it
            ' is handed back.
            Select Case e.TransactionType
                ' Registration request. Parameter 0 is the client's version text and parameter 1
                ' is the caller's computer name. The reply has a single element. It holds either a
                ' blocked-feature message or the executable version string, depending on the
                ' license edition.
                Case FOXEnum.genmFoxHubAPITransactionEventType.AddNewBotProject
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim strComputerName As String
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim delGetComputerName As GetComputerNameCallback

                    Dim intSubError As Integer
                    Dim strSubError As String

                    objHubClientVersion = Nothing
                    Try
                        ' The feature value is read twice from the edition's feature list.
                        ' Registration is refused when the permission for MaxBotProjectVersion is
                        ' NO or TimeLimited. Any other value falls through to the Else branch,
                        ' which performs the registration.
                        If mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.MaxBotProjectVersion).Value = FOXEnum.genmFeaturePermissionType2.NO OrElse
                            mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.MaxBotProjectVersion).Value = FOXEnum.genmFeaturePermissionType2.TimeLimited Then
                            ' In the refused path the one-element reply carries the edition's
                            ' blocked-feature text instead of a version string. The caller must
                            ' therefore read element 0 as text in both outcomes.
                            ReDim objData(0)
                            objData(0) = mobjSession.LicenseActivationHelper.Edition.GetBlockedFeatureMsg(genmBlockableFeatures.DatabaseConnections, "")
                        Else
                            Try
                                ' The client version string is parsed into a CVersion only for the
                                ' trace below. If parsing throws, the error is logged and
                                ' objHubClientVersion keeps its initial Nothing.
                                objHubClientVersion = New CVersion(objTransactionObject(0))
                            Catch ex As Exception
                                ' Standard local error pattern used throughout this method. The
                                ' HResult and message are copied into locals and written as a
                                ' trace item with thread -1. Execution then continues after End
                                ' Try, so a failed step does not end the transaction.
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                            ' The computer name is taken from parameter 1 through an implicit
                            ' conversion from Object to String.
                            strComputerName = objTransactionObject(1)
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "App Computer Name: """ & strComputerName & """", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                            Try
                                ' GetComputerNameFromAnnouncements is bound to the
                                ' GetComputerNameCallback delegate and run on the UI thread
                                ' through Invoke, receiving the caller's computer name. Its return
                                ' value, if any, is not used here. A failure is only logged, so
                                ' the version reply is still built afterwards.
                                delGetComputerName = AddressOf GetComputerNameFromAnnouncements
                                Me.Invoke(delGetComputerName, New Object() {strComputerName})
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try


                            ' The reply array is sized to one element here, before the version
                            ' lookup. As a result the array exists even if GetExeVersionAsString
                            ' throws, and element 0 then stays Nothing.
                            ReDim objData(0)

                            Try
                                objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try


                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    ' The reply is assigned whether or not the steps above succeeded. If an
                    ' exception struck before objData was sized, the method-level array is still
                    ' Nothing and that is what the caller receives.
                    e.Response = objData

                ' Queues a bot job that carries a data source. The parameters are, by position: 0
                ' client version, 1 job name, 2 project path, 3 List(Of Integer) of bot IDs, 4
                ' database path, 5 import template path, 6 unmark-records flag. The reply holds
                ' the version string and the new queue item ID. An ID of 0 tells the caller that
                ' nothing was queued.
                Case FOXEnum.genmFoxHubAPITransactionEventType.AddNewBotProjectAndQueueAJob
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim strJobName As String
                    Dim strProjectFilepath As String
                    Dim strDatabaseFilepath As String
                    Dim strImportTemplateFilepath As String
                    Dim objHubClientVersion As CVersion
                    Dim lngQueueItemID As Int32
                    Dim colBots As List(Of Integer)
                    Dim blnUnmarkRecords As Boolean
                    Dim strFullDatabasePath As String


                    Dim intSubError As Integer
                    Dim strSubError As String

                    ' These three values are reset before any work. Every early exit through
                    ' Exit_QueueAJob can then rely on lngQueueItemID being 0 unless a queue insert
                    ' actually succeeded.
                    objHubClientVersion = Nothing
                    colBots = Nothing
                    lngQueueItemID = 0

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    ' The seven parameters are read outside any inner Try. A missing index or a
                    ' value that cannot convert to the target type is therefore caught only by the
                    ' method-wide handler at the bottom. In that case e.Response is never assigned
                    ' for this transaction.
                    strJobName = objTransactionObject(1)
                    strProjectFilepath = objTransactionObject(2)
                    colBots = objTransactionObject(3)

                    strDatabaseFilepath = objTransactionObject(4)
                    strImportTemplateFilepath = objTransactionObject(5)
                    blnUnmarkRecords = objTransactionObject(6)

                    Try
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                If objTransactionObject IsNot Nothing Then
                                    ' The trace lists the parameter count and each received value.
                                    ' Bot IDs are written at trace level 1, so they nest under the
                                    ' other entries, one line per index from 0 to colBots.Count -
                                    ' 1.
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject.Count -> " & (objTransactionObject.Count()).ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strNickname -> " & strJobName, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strFOXFilepath-> " & strProjectFilepath, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strDataFilepath-> " & strDatabaseFilepath, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strImportTemplateFilepath ->" & strImportTemplateFilepath, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnUnmarkRecords ->" & blnUnmarkRecords, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    For i As Integer = 0 To colBots.Count - 1
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(List of Bots) Bot [" & i.ToString & "] ID -> " & colBots.Item(i).ToString, 1, Nothing, False, Nothing, True, False, intThreadID)
                                    Next


                                Else
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try


                    ' Everything from building the temporary project to queueing the job sits
                    ' inside this Try. The inner Try whose Finally closes the project sits within
                    ' it, so every exit path passes through that cleanup.
                    Try
                        ' Create a new project 
                        Dim objTempProject As CProject = Nothing
                        strFullDatabasePath = String.Empty
                        Try
                            ' A fresh CProject is created for each request. If the constructor
                            ' throws, objTempProject stays Nothing and the With block below fails
                            ' with it, which its own Catch logs.
                            objTempProject = New CProject
                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                        End Try

                        Try
                            ' Wires the temporary project before it is opened. ActionsDefs,
                            ' BuildDef and RunSettings are first pointed at the session's objects
                            ' and then replaced later in this same block with new instances. As a
                            ' result, only Diag, LanguageEngine, CurrentUser and SessionSettings
                            ' end up referring to session-level objects. Every connection and list
                            ' collection starts empty and is expected to be filled by OpenProject.
                            With objTempProject
                                .ActionsDefs = mobjSession.ActionDefs
                                .BuildDef = mobjSession.BuildDef
                                .Diag = mobjDiag

                                .BotMode = False
                                .LanguageEngine = mobjSession.LanguageEngine
                                .RunSettings = mobjSession.RunSettings
                                .CurrentUser = mobjSession.CurrentUser
                                .Variables = New CVariables
                                .LookupLists = New CLookupLists
                                .FileTemplates = New CFileTemplates
                                .ExcelConnections = New CExcelConnections
                                .EmulatorConnections = New CEmulatorConnections
                                .EmulatorDefs = New CEmulatorDefs
                                ' The emulator connections are given the project's own
                                ' EmulatorDefs instance, which was created on the previous line.
                                ' Connections and definitions therefore refer to the same
                                ' definition set.
                                .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                                .FTPConnections = New CFtpConnections
                                .Credentials = New CCredentials
                                .PdfConnections = New CPdfConnections
                                .Stack = New CStack
                                .LiveStack = New CStack
                                .RunSettings = New CRunSettings
                                .LoopTrackers = New CLoopTrackers
                                .TestStack = New CStack
                                .Engine_Database = New CEngine_Database
                                .ActionsDefs = New CActionDefs(Nothing)
                                .EmailAccounts = New CEmailAccounts
                                .SQLConnections = New CSQLConnections
                                .SlackConnections = New CSlackConnections
                                .SpecialItems = New CSpecialItems
                                .LinkedProjects = New CLinkedProjects
                                .NWCConnections = New IxsaZo.CNWCConnections
                                .BuildDef = New CBuildDef
                                ' One CDirty instance is created for the project and handed to
                                ' each of the thirteen collections in the lines that follow. A
                                ' change recorded through any of those collections lands on this
                                ' single shared object.
                                .Dirty = New CDirty
                                .Variables.Dirty = .Dirty
                                .LookupLists.Dirty = .Dirty
                                .FileTemplates.Dirty = .Dirty
                                .ExcelConnections.Dirty = .Dirty
                                .EmulatorConnections.Dirty = .Dirty
                                .FTPConnections.Dirty = .Dirty
                                .Credentials.Dirty = .Dirty
                                .PdfConnections.Dirty = .Dirty
                                .EmailAccounts.Dirty = .Dirty
                                .NWCConnections.Dirty = .Dirty
                                .LinkedProjects.Dirty = .Dirty
                                .SlackConnections.Dirty = .Dirty
                                .SQLConnections.Dirty = .Dirty

                                ' Each collection receives whatever Publish reference the new
                                ' project already holds. This block creates no Publish object, so
                                ' the collections share the value set when the CProject was
                                ' constructed.
                                .Variables.Publish = .Publish
                                .LookupLists.Publish = .Publish
                                .FileTemplates.Publish = .Publish
                                .ExcelConnections.Publish = .Publish
                                .EmulatorConnections.Publish = .Publish
                                .FTPConnections.Publish = .Publish
                                .Credentials.Publish = .Publish
                                .PdfConnections.Publish = .Publish
                                .EmailAccounts.Publish = .Publish
                                .NWCConnections.Publish = .Publish
                                .LinkedProjects.Publish = .Publish
                                .SlackConnections.Publish = .Publish
                                .SQLConnections.Publish = .Publish

                                ' The project takes the session's SessionSettings object. The
                                ' product name and demo flag are then written through that
                                ' reference, immediately after it is assigned.
                                .SessionSettings = mobjSession.SessionSettings
                                .SessionSettings.ProductName = "FoxHub"
                                .SessionSettings.DemoMode = False

                            End With
                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                        End Try

                        ' Try to open it
                        Try
                            ' OpenProject runs on the UI thread through the OpenAProjectCallback
                            ' delegate, and Invoke's Object result is converted with CBool. When
                            ' it returns False, the GoTo leaves the Try blocks. Because
                            ' blnJobQueued is still False, the Finally block below closes the
                            ' half-built project before control reaches Exit_QueueAJob with ID 0.
                            If CBool(Me.Invoke(New OpenAProjectCallback(Function() objTempProject.OpenProject(strProjectFilepath, False)))) = False Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project " & strProjectFilepath & " Failed to open.", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                End If
                                ' Project Failed to open
                                lngQueueItemID = 0
                                GoTo Exit_QueueAJob
                            End If

                            ' The publish check only applies when Botflow licensing is on. An
                            ' unpublished project is closed at once and then set to Nothing, so
                            ' the Finally block below does not close it a second time. A
                            ' placeholder job with no project or database is built only to record
                            ' a cancelled history entry from the System source.
                            If mobjSession.LicenseActivationHelper.BotflowLicenseing = True AndAlso mobjSession.IsBotFlowPublished(objTempProject) = False Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Botflow " & strProjectFilepath & " is not published!", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                End If

                                ' delete project
                                objTempProject.CloseProject(False, True, False, True, True)
                                objTempProject = Nothing

                                Dim objJob As CJob
                                objJob = New CJob(strJobName, -1, Nothing, Nothing, colBots)
                                objJob.FullProjectPath = strProjectFilepath
                                objJob.FullDatabasePath = strDatabaseFilepath
                                objJob.JobType = genmMgrJobType.Bot
                                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.System, Nothing)

                                Dim strAlert As String
                                ' The alert template is fetched by language key and then filled in
                                ' place. ~#1 becomes the project path, ~#2 the job name and ~#3
                                ' the literal source "API". The filled text is sent to the
                                ' session's alert channel.
                                strAlert = mobjLanguage.Lang("ALERT_BOTFLOW_NOTPUBLISHED", Nothing)
                                strAlert = strAlert.Replace("~#1", objJob.FullProjectPath)
                                strAlert = strAlert.Replace("~#2", objJob.JobName)
                                strAlert = strAlert.Replace("~#3", "API")
                                mobjSession.SendAlert(strAlert)

                                lngQueueItemID = 0
                                GoTo Exit_QueueAJob
                            End If

                            ' The After Task flag is only computed and written to the trace here.
                            ' No other code in this method reads it.
                            If objTempProject IsNot Nothing AndAlso objTempProject.AfterTask IsNot Nothing Then
                                blnAfterTaskProject = True
                            End If
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjAPIListener.APIEvent -> Job(" & strJobName & ") Project '" & strProjectFilepath & "' has an 'After Task' blnRunAfterTask -> " & blnAfterTaskProject.ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            End If
                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            ' An exception while opening or checking the project is treated like
                            ' an open failure. The queue ID stays 0 and control jumps to the exit,
                            ' passing through the Finally block that closes the project.
                            lngQueueItemID = 0
                            GoTo Exit_QueueAJob
                        End Try

                        ' blnConvertDatabase starts False. Only the text, CSV and Excel extensions
                        ' set it True. Those are the inputs that must go through the import
                        ' template and be converted into an engine database before a job can use
                        ' them.
                        Dim blnConvertDatabase As Boolean

                        ' objOriginalDatabase starts as Nothing. It is filled either directly by
                        ' the engine-database branches or, after a conversion, from the import
                        ' template. The open check and the job built below depend on it.
                        Dim objOriginalDatabase As CEngine_Database = Nothing
                        Dim objImportTemplate As iImportTemplate
                        Dim blnJobQueued As Boolean = False

                        Try
                            ' The import template receives the form's language engine and the
                            ' session settings before any file is read. Its input type is then
                            ' chosen from the file extension below.
                            objImportTemplate = New CImportTemplate
                            objImportTemplate.LanguageEngine = mobjLanguage
                            objImportTemplate.SessionSettings = mobjSession.SessionSettings

                            ' Get the Database file extension
                            Dim strDatabaseFileExtension As String = String.Empty
                            Dim strDatabaseProjectName As String = String.Empty
                            Dim blnSaveDatabaseInProject As Boolean = False

                            Try
                                ' The extension is upper-cased, and a "!" inside it marks a
                                ' database named within a file. For example,
                                ' "C:\d\orders.mdb!Orders" yields ".MDB!ORDERS" (11 chars). The
                                ' part from the "!" is "!ORDERS" (7 chars), so
                                ' blnSaveDatabaseInProject becomes True and Left keeps 11 - 7 = 4
                                ' chars, giving ".MDB". A bare trailing "!" gives a one-character
                                ' part and ends the request with ID 0.
                                strDatabaseFileExtension = IO.Path.GetExtension(strDatabaseFilepath).ToUpper

                                ' We know that if the file extension contains "!" this is a database that IS inside of a Project!
                                If strDatabaseFileExtension.Contains("!") = True Then
                                    ' Database inside of a project update.
                                    ' get the Database Name
                                    strDatabaseProjectName = strDatabaseFileExtension.Substring(strDatabaseFileExtension.IndexOf("!"))
                                    If strDatabaseProjectName.Length > 1 Then
                                        ' The file size is greater then "!" meaning it has been obtained
                                        blnSaveDatabaseInProject = True
                                        ' Remove the Database name from the file extension and continue.
                                        strDatabaseFileExtension = Strings.Left(strDatabaseFileExtension, strDatabaseFileExtension.Length - strDatabaseProjectName.Length)
                                    ElseIf strDatabaseProjectName.Length = 1 Then
                                        ' The Database Project has not been given!
                                        lngQueueItemID = 0
                                        GoTo Exit_QueueAJob
                                    End If
                                End If
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try

                            Try
                                ' The cleaned extension picks the path. Text, CSV and Excel files
                                ' need conversion. .ACCDB/.MDB and .DBF files are loaded directly
                                ' as engine databases. An extension not listed leaves
                                ' blnConvertDatabase False and objOriginalDatabase Nothing.
                                Select Case strDatabaseFileExtension
                                    Case ".CSV"

                                        ' These branches only set the template's input type and
                                        ' mark the file for conversion. The file itself is not
                                        ' read until the conversion block further down.
                                        objImportTemplate.InputDatabaseType = genmDataSourceType.CSV
                                        blnConvertDatabase = True

                                    Case ".SDF",
                                         ".TXT",
                                         ".PRN"

                                        objImportTemplate.InputDatabaseType = genmDataSourceType.TextFile
                                        blnConvertDatabase = True

                                    Case ".XLS",
                                         ".XLSX",
                                         ".XLSM"

                                        objImportTemplate.InputDatabaseType = genmDataSourceType.Excel
                                        blnConvertDatabase = True


                                    ' For these extensions the file is used directly, through the
                                    ' MSJetOLEDB source type. When the path already names an inner
                                    ' database after "!", it is passed as it stands. Otherwise one
                                    ' is made from the file name. For example, "C:\d\orders.mdb"
                                    ' becomes "C:\d\orders.mdb!orders".
                                    Case ".ACCDB",
                                         ".MDB"
                                        ' This is an Engine Database
                                        If blnSaveDatabaseInProject = True Then
                                            Try
                                                ' GetAPIJobDatabase runs on the UI thread. Invoke's
                                                ' Object result is assigned to a CEngine_Database
                                                ' through implicit conversion. An exception is
                                                ' logged and leaves the variable Nothing, which the
                                                ' check that follows treats as failure.
                                                objOriginalDatabase = Me.Invoke(New GetDatabaseForAPIHandler(Function() GetAPIJobDatabase(strDatabaseFilepath, genmDataSourceType.MSJetOLEDB)))
                                            Catch ex As Exception
                                                intSubError = ex.HResult
                                                strSubError = ex.Message
                                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                            End Try

                                            If objOriginalDatabase Is Nothing Then
                                                If mobjDiag IsNot Nothing Then
                                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & strJobName & ") FAILED to be added call to Get Database -> " & strDatabaseFilepath & "   FAILED!", Nothing, Nothing, True, Nothing, True, False, -1)
                                                End If
                                                ' Message suppression is forced off on this exit, as
                                                ' it is on the other database failures. Control then
                                                ' jumps to the exit label with the queue ID still 0.
                                                mblnSuppressMessages = False
                                                mobjSession.SuppressMessages = False
                                                GoTo Exit_QueueAJob
                                            End If
                                            ' Get the Database Name from the Project!
                                            strFullDatabasePath = strDatabaseFilepath

                                        Else

                                            Try
                                                objOriginalDatabase = Me.Invoke(New GetDatabaseForAPINoProjectSaveHandler(Function() GetAPIJobDatabase(strDatabaseFilepath & "!" & IO.Path.GetFileNameWithoutExtension(strDatabaseFilepath), genmDataSourceType.MSJetOLEDB)))
                                            Catch ex As Exception
                                                intSubError = ex.HResult
                                                strSubError = ex.Message
                                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                            End Try
                                            If objOriginalDatabase Is Nothing Then
                                                If mobjDiag IsNot Nothing Then
                                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & strJobName & ") FAILED to be added call to Get Database -> " & strDatabaseFilepath & "   FAILED!", Nothing, Nothing, True, Nothing, True, False, -1)
                                                End If
                                                mblnSuppressMessages = False
                                                mobjSession.SuppressMessages = False
                                                GoTo Exit_QueueAJob
                                            End If

                                            ' The stored path includes the generated "!name"
                                            ' suffix. The job therefore records the same compound
                                            ' path that was used to load the database.
                                            strFullDatabasePath = strDatabaseFilepath & "!" & IO.Path.GetFileNameWithoutExtension(strDatabaseFilepath)

                                        End If
                                        blnConvertDatabase = False

                                    ' This branch loads the file through the Foxpro source type,
                                    ' with the path passed unchanged. Its failure handling mirrors
                                    ' the branch above.
                                    Case ".DBF"

                                        Try
                                            objOriginalDatabase = Me.Invoke(New GetDatabaseForAPIWithoutProjectHandler(Function() GetAPIJobDatabase(strDatabaseFilepath, genmDataSourceType.Foxpro)))
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try
                                        If objOriginalDatabase Is Nothing Then
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & strJobName & ") FAILED to be added call to Get Database -> " & strDatabaseFilepath & "   FAILED!", Nothing, Nothing, True, Nothing, True, False, -1)
                                            End If
                                            mblnSuppressMessages = False
                                            mobjSession.SuppressMessages = False
                                            GoTo Exit_QueueAJob
                                        End If

                                        strFullDatabasePath = strDatabaseFilepath
                                        blnConvertDatabase = False

                                End Select

                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try

                            ' Conversion pipeline. The steps run in order: read the template
                            ' settings, reapply the input type, apply output options, then, for
                            ' non-Excel sources only, parse, validate and build the creation
                            ' definitions. The converter runs last. Each step except the final
                            ' conversion only logs its failure and lets the next one run.
                            If blnConvertDatabase = True Then
                                objImportTemplate.InputFile = strDatabaseFilepath

                                ' Try to read in the Database Template (Current Settings)
                                Try
                                    ' ReadTemplate loads settings from the import template file on
                                    ' the UI thread. Its False result is only written to the trace
                                    ' and does not stop the job.
                                    If CBool(Me.Invoke(New ReadInTemplateHandler(Function() objImportTemplate.ReadTemplate(strImportTemplateFilepath)))) = False Then
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to read in the read template -> " & strImportTemplateFilepath, Nothing, Nothing, False, Nothing, True, False, -1)
                                        End If
                                    Else
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESS read in the read template -> " & strImportTemplateFilepath, Nothing, Nothing, False, Nothing, True, False, -1)
                                        End If
                                    End If
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try

                                ' Try to Set Database Settings
                                Try
                                    ' The template's current input type is passed as the Invoke
                                    ' argument, and the lambda writes it back to the same property
                                    ' on the UI thread. The stored value does not change, but the
                                    ' property assignment is performed on the form's thread.
                                    Me.Invoke(New SetDatabaseSettingsHandler(Sub(venmType) objImportTemplate.InputDatabaseType = venmType), objImportTemplate.InputDatabaseType)
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try


                                ' Try to Set Database Optional Settings
                                Try
                                    ' SetAPIJobOutput receives the template on the UI thread to
                                    ' apply output settings. Exceptions are only logged.
                                    Me.Invoke(New SetDatabaseOptionalSettingsHandler(Sub() SetAPIJobOutput(objImportTemplate)))
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try

                                ' Other Database Stuff
                                Try
                                    ' Excel input skips parsing, validation and
                                    ' creation-definition generation, and goes straight to
                                    ' conversion.
                                    If objImportTemplate.InputDatabaseType <> genmDataSourceType.Excel Then
                                        ' Try to Parse Data for Variant Table 

                                        Try
                                            ' ParseAPIJobData runs on the UI thread. Its Boolean
                                            ' result is only traced, so a parse failure still
                                            ' proceeds to validation.
                                            If CBool(Me.Invoke(New ParseDataHandler(Function() ParseAPIJobData(objImportTemplate)))) = False Then
                                                If mobjDiag IsNot Nothing Then
                                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to ParseData -> " & strImportTemplateFilepath, Nothing, Nothing, False, Nothing, True, False, -1)
                                                End If
                                            Else
                                                If mobjDiag IsNot Nothing Then
                                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESS ParseData -> " & strImportTemplateFilepath, Nothing, Nothing, False, Nothing, True, False, -1)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try

                                        ' Try to Build Variant Table 
                                        Try
                                            ' BeginValidate is started through Invoke. Completion
                                            ' is then detected by the polling loop below rather
                                            ' than by a return value.
                                            Me.Invoke(New BuildVariantTableHandler(AddressOf objImportTemplate.BeginValidate))
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try


                                        ' Try to Parse Data for Counter Table and the Key Constraints
                                        Try
                                            ' This thread checks Validated every 100 ms and sleeps
                                            ' in between. The loop has no count or time limit; it
                                            ' ends only when Validated reads True or reading it
                                            ' throws.
                                            While (objImportTemplate.Validated = False)
                                                System.Threading.Thread.Sleep(100)
                                            End While
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try

                                        ' Try to Build Counter Table and the Key Constraints
                                        Try
                                            ' Creation definitions are generated only when none
                                            ' exist yet. The header argument is RawData(0) when
                                            ' FieldNamesProvided is True and an empty string
                                            ' otherwise, so a header-less file is handed no column
                                            ' names.
                                            Me.Invoke(New BuildCounterTableAndKeyConstraintsHandler(Sub() If objImportTemplate.CreationDefinitions Is Nothing OrElse objImportTemplate.CreationDefinitions.Count = 0 Then objImportTemplate.GenerateCreationDefinitions(If(objImportTemplate.FieldNamesProvided, objImportTemplate.RawData(0), ""))))
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try
                                    End If
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try

                                Try
                                    ' Convert The Database
                                    If CType(Me.Invoke(New ConvertDatabaseHandler(Function() New CDataImport().Convert(objImportTemplate, True))), genmConvertErrorCode) <> genmConvertErrorCode.NoError Then
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Convert Database " & objImportTemplate.InputFile & " Failed.", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                        End If
                                        lngQueueItemID = 0
                                        GoTo Exit_QueueAJob
                                    End If
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try

                                ' The output type decides how the converted database is reopened.
                                ' Output types other than the three listed here leave
                                ' objOriginalDatabase as it was, which is Nothing on this path.
                                Select Case objImportTemplate.OutputDatabaseType
                                    Case genmOutputDatabaseType.FOXEngine,
                                         genmOutputDatabaseType.FOXEngineFile
                                        ' Get the Database Name from the Project!
                                        Try
                                            ' For engine output, the template's DatabaseOutfile is
                                            ' extended with an inner name built from its own file
                                            ' name. For example, "C:\out\orders.accdb" becomes
                                            ' "C:\out\orders.accdb!orders". GetEngineDatabase is
                                            ' then called after this change, and the job path is
                                            ' taken from it.
                                            objImportTemplate.DatabaseOutfile = objImportTemplate.DatabaseOutfile & "!" & IO.Path.GetFileNameWithoutExtension(objImportTemplate.DatabaseOutfile)
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try

                                        ' Try to get the Database
                                        Try
                                            objOriginalDatabase = Me.Invoke(New GetDatabaseForAPINoProjectSaveHandler(AddressOf objImportTemplate.GetEngineDatabase))
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try
                                        If objOriginalDatabase Is Nothing Then
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & strJobName & ") FAILED to be added call to Get Database -> " & strDatabaseFilepath & "   FAILED!", Nothing, Nothing, True, Nothing, True, False, -1)
                                            End If
                                            mblnSuppressMessages = False
                                            mobjSession.SuppressMessages = False
                                            GoTo Exit_QueueAJob
                                        End If
                                        ' Use our Converted Engine Database.
                                        strFullDatabasePath = objImportTemplate.DatabaseOutfile

                                    ' Project databases are read back through GetEngineDatabase
                                    ' without adding any suffix. The job then records
                                    ' DatabaseOutfile unchanged.
                                    Case genmOutputDatabaseType.ProjectDatabase
                                        'All databases regardless if they are outside or inside of a Project, they are now part of the Project.
                                        Try
                                            objOriginalDatabase = Me.Invoke(New GetDatabaseForConvertHandler(AddressOf objImportTemplate.GetEngineDatabase))
                                        Catch ex As Exception
                                            intSubError = ex.HResult
                                            strSubError = ex.Message
                                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                        End Try
                                        If objOriginalDatabase Is Nothing Then
                                            If mobjDiag IsNot Nothing Then
                                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "QueueItem (" & strJobName & ") FAILED to be added call to Get Database -> " & strDatabaseFilepath & "   FAILED!", Nothing, Nothing, True, Nothing, True, False, -1)
                                            End If
                                            mblnSuppressMessages = False
                                            mobjSession.SuppressMessages = False
                                            GoTo Exit_QueueAJob
                                        End If
                                        ' Use our Converted Engine Database.
                                        strFullDatabasePath = objImportTemplate.DatabaseOutfile
                                End Select
                            End If


                            Try
                                ' Every database path converges here. A database that loaded but
                                ' did not open ends the request with ID 0. The trace message joins
                                ' DatabasePath and DatabaseName with a backslash.
                                If objOriginalDatabase.IsOpen = False Then
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to open the Database!" & objOriginalDatabase.DatabasePath & "\" & objOriginalDatabase.DatabaseName & " Failed.", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                    End If
                                    lngQueueItemID = 0
                                    GoTo Exit_QueueAJob
                                End If
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try

                            ' Messages are suppressed both on the form flag and in the session
                            ' while the job is created and handed to the queue. They are switched
                            ' back off after the queue insert returns, or on its failure exit.
                            mblnSuppressMessages = True
                            mobjSession.SuppressMessages = True

                            ' Create Job to add to Queue
                            Dim objTempJob As CJob

                            Try
                                ' Create the new Job
                                objTempJob = New CJob(strJobName, -1, objTempProject, objOriginalDatabase, colBots)
                                objTempJob.FullProjectPath = strProjectFilepath
                                objTempJob.FullDatabasePath = strFullDatabasePath
                                objTempJob.JobType = genmMgrJobType.Bot

                                ' See if we can add it to the Queue (and update to all clients)
                                Try
                                    ' The queue insert runs on the UI thread, with the job passed
                                    ' as the Invoke argument. A False result resets suppression
                                    ' and exits with ID 0, and the Finally block then closes the
                                    ' project.
                                    If CBool(Me.Invoke(New AddItemToQueueFromAPIHandler(AddressOf mobjQueueItems.AddItemToQueueFromAPI), objTempJob)) = False Then
                                        If mobjDiag IsNot Nothing Then
                                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTempJob -> " & objTempJob.JobName & " FAILED to be added to the Queue!", Nothing, Nothing, True, Nothing, True, False, -1)
                                        End If
                                        mblnSuppressMessages = False
                                        mobjSession.SuppressMessages = False
                                        GoTo Exit_QueueAJob
                                    End If
                                    ' The queued flag is set before the ID lookup. Even if the
                                    ' lookup throws, the Finally block no longer closes a project
                                    ' that the queue now holds.
                                    blnJobQueued = True
                                    ' The new queue item is found by reference identity: the item
                                    ' whose Project is the very object just queued. First throws
                                    ' when nothing matches. The Catch below then logs the error
                                    ' and the ID sent back stays 0.
                                    lngQueueItemID = mobjQueueItems.Values.First(Function(q) q.Project Is objTempJob.Project).QueueItemID
                                Catch ex As Exception
                                    intSubError = ex.HResult
                                    strSubError = ex.Message
                                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                End Try

                                mblnSuppressMessages = False
                                mobjSession.SuppressMessages = False

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Successfully Created QueueItem with ID -> [" & lngQueueItemID.ToString & "]", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                End If
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try

                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                        Finally
                            ' This cleanup runs on every exit from the inner Try, including each
                            ' GoTo to Exit_QueueAJob. It closes the temporary project unless the
                            ' job was queued or the project was already closed and set to Nothing.
                            If blnJobQueued = False AndAlso objTempProject IsNot Nothing Then
                                objTempProject.CloseProject(False, True, False, True, True)
                            End If
                        End Try

                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try


' All paths of this transaction meet here, the successful one and each early GoTo. The reply shape
' is therefore always the same two elements.
Exit_QueueAJob:
                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    ' Element 1 is an Int32 queue item ID. Zero means the job was not queued or
                    ' its ID could not be found.
                    objData(1) = lngQueueItemID
                    e.Response = objData


                ' Queues a job that has no data source. The parameters are, by position: 0 client
                ' version, 1 job name, 2 project path, 3 List(Of Integer) of bot IDs. The reply
                ' has the same two elements as the data-source variant: the version string and the
                ' queue item ID, or 0.
                Case FOXEnum.genmFoxHubAPITransactionEventType.AddNewJobToQueue
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim strJobName As String
                    Dim strProjectFilepath As String
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim lngQueueItemID As Int32
                    Dim colBots As List(Of Integer)


                    Dim intSubError As Integer
                    Dim strSubError As String

                    objHubClientVersion = Nothing
                    colBots = Nothing
                    lngQueueItemID = 0

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    strJobName = objTransactionObject(1)
                    strProjectFilepath = objTransactionObject(2)
                    colBots = objTransactionObject(3)

                    Try
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                If objTransactionObject IsNot Nothing Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject.Count -> " & (objTransactionObject.Count()).ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strNickname -> " & strJobName, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strFOXFilepath-> " & strProjectFilepath, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    For i As Integer = 0 To colBots.Count - 1
                                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(List of Bots) Bot [" & i.ToString & "] ID -> " & colBots.Item(i).ToString, 1, Nothing, False, Nothing, True, False, intThreadID)
                                    Next

                                Else
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try


                    Try
                        ' Create a new project 
                        Dim objTempProject As CProject = Nothing
                        ' In this branch the project is constructed outside its own Try. A
                        ' constructor failure goes to the outer Catch and skips straight to the
                        ' trace and the reply with ID 0.
                        objTempProject = New CProject

                        Try
                            ' The wiring is the same as in the data-source branch. The session's
                            ' ActionsDefs, BuildDef and RunSettings are replaced by new instances
                            ' later in the block, and all thirteen collections share one CDirty
                            ' and the project's existing Publish reference.
                            With objTempProject
                                .ActionsDefs = mobjSession.ActionDefs
                                .BuildDef = mobjSession.BuildDef
                                .Diag = mobjDiag

                                .BotMode = False
                                .LanguageEngine = mobjSession.LanguageEngine
                                .RunSettings = mobjSession.RunSettings
                                .CurrentUser = mobjSession.CurrentUser
                                .Variables = New CVariables
                                .LookupLists = New CLookupLists
                                .FileTemplates = New CFileTemplates
                                .ExcelConnections = New CExcelConnections
                                .EmulatorConnections = New CEmulatorConnections
                                .EmulatorDefs = New CEmulatorDefs
                                .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                                .FTPConnections = New CFtpConnections
                                .Credentials = New CCredentials
                                .PdfConnections = New CPdfConnections
                                .Stack = New CStack
                                .LiveStack = New CStack
                                .RunSettings = New CRunSettings
                                .LoopTrackers = New CLoopTrackers
                                .TestStack = New CStack
                                .Engine_Database = New CEngine_Database
                                .ActionsDefs = New CActionDefs(Nothing)
                                .EmailAccounts = New CEmailAccounts
                                .SQLConnections = New CSQLConnections
                                .SlackConnections = New CSlackConnections
                                .SpecialItems = New CSpecialItems
                                .LinkedProjects = New CLinkedProjects
                                .NWCConnections = New IxsaZo.CNWCConnections
                                .BuildDef = New CBuildDef
                                .Dirty = New CDirty
                                .Variables.Dirty = .Dirty
                                .LookupLists.Dirty = .Dirty
                                .FileTemplates.Dirty = .Dirty
                                .ExcelConnections.Dirty = .Dirty
                                .EmulatorConnections.Dirty = .Dirty
                                .FTPConnections.Dirty = .Dirty
                                .Credentials.Dirty = .Dirty
                                .PdfConnections.Dirty = .Dirty
                                .EmailAccounts.Dirty = .Dirty
                                .NWCConnections.Dirty = .Dirty
                                .LinkedProjects.Dirty = .Dirty
                                .SlackConnections.Dirty = .Dirty
                                .SQLConnections.Dirty = .Dirty

                                .Variables.Publish = .Publish
                                .LookupLists.Publish = .Publish
                                .FileTemplates.Publish = .Publish
                                .ExcelConnections.Publish = .Publish
                                .EmulatorConnections.Publish = .Publish
                                .FTPConnections.Publish = .Publish
                                .Credentials.Publish = .Publish
                                .PdfConnections.Publish = .Publish
                                .EmailAccounts.Publish = .Publish
                                .NWCConnections.Publish = .Publish
                                .LinkedProjects.Publish = .Publish
                                .SlackConnections.Publish = .Publish
                                .SQLConnections.Publish = .Publish

                                .SessionSettings = mobjSession.SessionSettings
                                .SessionSettings.ProductName = "FoxHub"
                                .SessionSettings.DemoMode = False

                            End With
                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                        End Try


                        Try
                            ' Try to open it
                            ' Open that project
                            ' Make sure to use Invoke if API calls are asking for updates.
                            If CBool(Me.Invoke(New OpenAProjectCallback(Function() objTempProject.OpenProject(strProjectFilepath, False)))) = False Then

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project " & strProjectFilepath & " Failed to open.", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                End If
                                ' Project Failed to open
                                lngQueueItemID = 0
                                GoTo Exit_AddNewJob
                            End If

                            If mobjSession.LicenseActivationHelper.BotflowLicenseing = True AndAlso mobjSession.IsBotFlowPublished(objTempProject) = False Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Botflow " & strProjectFilepath & " is not published!", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                                End If

                                ' delete project
                                objTempProject.CloseProject(False, True, False, True, True)
                                objTempProject = Nothing

                                Dim objJob As CJob
                                objJob = New CJob(strJobName, -1, Nothing, Nothing, colBots)
                                objJob.FullProjectPath = strProjectFilepath
                                ' The cancelled-history placeholder here uses JobType ConvertFile
                                ' and sets no database path, which matches the job type this
                                ' branch queues.
                                objJob.JobType = genmMgrJobType.ConvertFile
                                CreateCancelledHistoryEntry(objJob, genmMgrSourceType.System, Nothing)

                                Dim strAlert As String
                                strAlert = mobjLanguage.Lang("ALERT_BOTFLOW_NOTPUBLISHED", Nothing)
                                strAlert = strAlert.Replace("~#1", objJob.FullProjectPath)
                                strAlert = strAlert.Replace("~#2", objJob.JobName)
                                strAlert = strAlert.Replace("~#3", "API")
                                mobjSession.SendAlert(strAlert)

                                lngQueueItemID = 0
                                GoTo Exit_AddNewJob
                            End If

                            Try
                                ' Reading AfterTask is wrapped in its own Try, so an error here is
                                ' logged and the job is still created. The flag is used only in
                                ' the trace that follows.
                                If objTempProject IsNot Nothing AndAlso objTempProject.AfterTask IsNot Nothing Then
                                    blnAfterTaskProject = True
                                End If
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjAPIListener.APIEvent -> Job(" & strJobName & ") Project '" & strProjectFilepath & "' has an 'After Task' blnRunAfterTask -> " & blnAfterTaskProject.ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            End If

                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            lngQueueItemID = 0
                            GoTo Exit_AddNewJob
                        End Try

                        ' Create Job to add to Queue
                        Dim objTempJob As CJob

                        Try
                            ' Create the new Job
                            objTempJob = New CJob(strJobName, -1, objTempProject, Nothing, colBots)
                            objTempJob.FullProjectPath = strProjectFilepath
                            objTempJob.FullDatabasePath = String.Empty
                            objTempJob.JobType = genmMgrJobType.ConvertFile

                            ' See if we can add it to the Queue (and update to all clients)
                            Try
                                ' The queue insert runs on the UI thread. This branch has no
                                ' Finally block, so on a False result the project is closed
                                ' explicitly here before the jump.
                                If CBool(Me.Invoke(New AddItemToQueueFromAPIHandler(AddressOf mobjQueueItems.AddItemToQueueFromAPI), objTempJob)) = False Then
                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTempJob -> " & objTempJob.JobName & " FAILED to be added to the Queue!", Nothing, Nothing, True, Nothing, True, False, -1)
                                    End If
                                    mblnSuppressMessages = False
                                    mobjSession.SuppressMessages = False
                                    objTempProject.CloseProject(False, True, False, True, True)
                                    GoTo Exit_AddNewJob
                                End If
                                ' The queue ID is found by the same reference match on Project as
                                ' in the other branch. If nothing matches, First throws, the Catch
                                ' logs it, and the ID remains 0.
                                lngQueueItemID = mobjQueueItems.Values.First(Function(q) q.Project Is objTempJob.Project).QueueItemID
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                        Catch ex As Exception
                            intSubError = ex.HResult
                            strSubError = ex.Message
                            If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                        End Try

                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    ' Timed activities create a Set Timer Alert during the Add Item to the Queue event, so message suppression is reset here.
                    mblnSuppressMessages = False
                    mobjSession.SuppressMessages = False

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Successfully Created QueueItem with ID -> [" & lngQueueItemID.ToString & "]", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                    End If
' Both the normal flow and every GoTo arrive here. Jumps skip the suppression reset and the
' success trace just above.
Exit_AddNewJob:
                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objData(1) = lngQueueItemID
                    e.Response = objData

                ' Reports a queue item's run state. Parameter 0 is the client version and
                ' parameter 1 is the queue item ID. The reply's element 1 is the run state
                ' converted to Integer.
                Case FOXEnum.genmFoxHubAPITransactionEventType.GetQueueItemDetails
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim intQueueItemID As Integer
                    ' Assigning Nothing to an enum gives its zero value. An ID that is not in the
                    ' queue therefore produces CInt(0) in the reply, not an error.
                    Dim enmQueueItemRunState As genmMgrQueueItemRunState = Nothing


                    Dim intSubError As Integer
                    Dim strSubError As String

                    objHubClientVersion = Nothing

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    intQueueItemID = objTransactionObject(1)

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            If objTransactionObject IsNot Nothing Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Incoming Params: intQueueItemID(" & intQueueItemID & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            Else
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            End If
                        End If
                    End If

                    Try
                        ' The queue collection is keyed by the ID's string form; for example, 42
                        ' is looked up as "42". Contains is checked first, so QueueItem is only
                        ' called for an existing key.
                        If mobjQueueItems.Contains(intQueueItemID.ToString) = True Then
                            Try
                                enmQueueItemRunState = mobjQueueItems.QueueItem(intQueueItemID.ToString).QueueItemRunState
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Successfully obtained QueueItem Run State(" & intQueueItemID & ") -> " & enmQueueItemRunState.ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            End If
                        Else
                            enmQueueItemRunState = Nothing
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objData(1) = CInt(enmQueueItemRunState)
                    e.Response = objData


                ' Login request. Parameters 1 to 3 are user name, password and domain. The reply's
                ' element 1 is a Boolean success flag, which starts False and is set only by the
                ' credential check or the shortcut below.
                Case FOXEnum.genmFoxHubAPITransactionEventType.LoginUser
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim strUsername As String
                    Dim strPassword As String
                    Dim strDomain As String

                    Dim intSubError As Integer
                    Dim strSubError As String

                    Dim blnLoginSuccess As Boolean = False

                    Try
                        ' When no startup login message object exists, the request succeeds
                        ' immediately. It skips version parsing, tracing and credential checking,
                        ' and jumps straight to building the reply.
                        If mobjStartupMsg_Login Is Nothing Then
                            blnLoginSuccess = True
                            GoTo Exit_Login
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objHubClientVersion = Nothing
                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    strUsername = objTransactionObject(1)
                    strPassword = objTransactionObject(2)
                    strDomain = objTransactionObject(3)

                    Try
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                If objTransactionObject IsNot Nothing Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject.Count->" & objTransactionObject.Count().ToString, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strUsername -> " & strUsername, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    ' Only the password's length is written to the trace; its text
                                    ' is never included in a trace line.
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strPassword (Length) -> " & strPassword.Length, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strDomain -> " & strDomain, Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                Else
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try


                    Try
                        ' SubmitLoginCredentialsFromAPI runs on the UI thread with the three
                        ' credential values as Invoke arguments. If it throws, the flag keeps its
                        ' earlier False value.
                        If CBool(Me.Invoke(New LoginUserHandler(AddressOf SubmitLoginCredentialsFromAPI), strUsername, strPassword, strDomain)) = False Then
                            blnLoginSuccess = False
                        Else
                            blnLoginSuccess = True
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    If blnLoginSuccess = True Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Successfully Logged in under user name -> [" & strUsername & "]", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                        End If
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to Log in under user name -> [" & strUsername & "]", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                        End If
                    End If

Exit_Login:
                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objData(1) = blnLoginSuccess
                    e.Response = objData

                ' Answers whether a queue item still exists. Parameter 1 is the ID, and the
                ' reply's element 1 is True only when the queue collection holds that ID's string
                ' key.
                Case FOXEnum.genmFoxHubAPITransactionEventType.CheckQueueItemStatus
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim intQueueItemID As Integer


                    Dim intSubError As Integer
                    Dim strSubError As String
                    Dim blnQueueItemContains As Boolean = False


                    objHubClientVersion = Nothing

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    intQueueItemID = objTransactionObject(1)

                    Try
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                If objTransactionObject IsNot Nothing Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Incoming Param: intQueueItemID(" & intQueueItemID & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                Else
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try


                    Try
                        If mobjQueueItems.Contains(CStr(intQueueItemID)) = True Then
                            blnQueueItemContains = True
                        Else
                            blnQueueItemContains = False
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objData(1) = blnQueueItemContains
                    e.Response = objData

                ' Re-queues an existing item. Parameter 1 is the ID. The reply's element 1 reports
                ' whether the item was found, not whether re-queueing succeeded.
                Case FOXEnum.genmFoxHubAPITransactionEventType.RequeueQueueItem
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim objHubClientVersion As FOXCore.CVersion = Nothing
                    Dim intQueueItemID As Integer
                    Dim blnQueueItemFound As Boolean = False

                    Dim intSubError As Integer
                    Dim strSubError As String

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    intQueueItemID = objTransactionObject(1)

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            If objTransactionObject IsNot Nothing Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Incoming Param: intQueueItemID(" & intQueueItemID & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            Else
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "objTransactionObject is NOTHING", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                            End If
                        End If
                    End If

                    Try
                        If mobjQueueItems.Contains(CStr(intQueueItemID)) = True Then
                            Try
                                ' The item is first removed from the completed queue on the UI
                                ' thread, before the re-queue call. A failure in that removal is
                                ' only logged, and the re-queue is still attempted.
                                Me.Invoke(New RemoveQueueItemFromCompletedQueueWithIDHandler(AddressOf RemoveQueueItemFromCompletedQueueWithID), intQueueItemID.ToString)
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                            Try
                                If mobjQueueItems.QueueItem(CStr(intQueueItemID)) IsNot Nothing Then
                                    Try
                                        ' ReQueueJobWithID runs on the UI thread with the ID as a
                                        ' string. blnQueueItemFound is set after this inner Try,
                                        ' so it becomes True once the item exists, whether or not
                                        ' the re-queue call threw.
                                        Me.Invoke(New ResendQueueItem(AddressOf ReQueueJobWithID), intQueueItemID.ToString)
                                    Catch ex As Exception
                                        intSubError = ex.HResult
                                        strSubError = ex.Message
                                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                                    End Try
                                    blnQueueItemFound = True
                                Else
                                    blnQueueItemFound = False
                                End If
                            Catch ex As Exception
                                intSubError = ex.HResult
                                strSubError = ex.Message
                                If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                            End Try
                        Else
                            blnQueueItemFound = False
                        End If
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    objData(1) = blnQueueItemFound
                    e.Response = objData

                ' Returns the known bots. The reply's element 1 is a Dictionary mapping each BotID
                ' to its BotComputerName.
                Case FOXEnum.genmFoxHubAPITransactionEventType.GetBotList
                    Dim objTransactionObject() As Object = e.Parameters
                    Dim objHubClientVersion As FOXCore.CVersion
                    Dim dicBots As Dictionary(Of Integer, String) = Nothing

                    Dim intSubError As Integer
                    Dim strSubError As String


                    objHubClientVersion = Nothing

                    Try
                        objHubClientVersion = New CVersion(objTransactionObject(0))
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "HubClientVersion(" & objHubClientVersion.GetVersionAsString & ")", Nothing, Nothing, False, Nothing, True, False, intThreadID)

                    Try
                        ' ToDictionary builds one entry per bot value in the collection and throws
                        ' on a repeated BotID. The Catch then leaves dicBots as Nothing.
                        dicBots = mobjBots.Values.ToDictionary(Function(x) x.BotID, Function(y) y.BotComputerName)
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            ' An empty dictionary is traced as a failure to obtain bots. A
                            ' non-empty one is traced with one nested line per bot, showing its
                            ' name and ID.
                            If dicBots.Values.Count > 0 Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Found [" & dicBots.Count.ToString & "] Bots", Nothing, Nothing, False, Nothing, True, False, intThreadID)
                                For Each kvpBot As KeyValuePair(Of Integer, String) In dicBots
                                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bot " & kvpBot.Value & " ID -> [" & kvpBot.Key.ToString & "]", 1, Nothing, False, Nothing, True, False, intThreadID)
                                Next
                            Else
                                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to obtain Bots.", Nothing, Nothing, True, Nothing, True, False, intThreadID)
                            End If
                        End If
                    End If

                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try

                    Try
                        ' The dictionary object itself is placed in the reply, with no copy made
                        ' here.
                        objData(1) = dicBots
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    e.Response = objData

                ' Health check. The reply's element 1 is always True as long as this branch runs.
                ' The reply is assigned before the window is restored, so a failure in
                ' UnminimizeMe cannot change what the caller receives.
                Case FOXEnum.genmFoxHubAPITransactionEventType.CheckHubManagerStatus
                    Dim intSubError As Integer
                    Dim strSubError As String

                    ReDim objData(1)
                    Try
                        objData(0) = mobjSession.SessionSettings.GetExeVersionAsString
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
                    objData(1) = True
                    e.Response = objData

                    Try
                        ' UnminimizeMe runs on the UI thread through a lambda. Every status check
                        ' therefore also brings the manager window back from its minimized state.
                        Me.Invoke(Sub() UnminimizeMe())
                    Catch ex As Exception
                        intSubError = ex.HResult
                        strSubError = ex.Message
                        If mobjDiag IsNot Nothing Then If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Error HResult = " & intSubError & " Error = '" & strSubError & "'", Nothing, Nothing, False, Nothing, True, False, -1)
                    End Try
            End Select
            ' The exit trace is written only when the Select completes without reaching the outer
            ' Catch.
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, Nothing, Nothing, -1)
            End If
        Catch ex As Exception
            Dim intSubError As Integer
            Dim strSubError As String
            intSubError = ex.HResult
            strSubError = ex.Message
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intSubError, strSubError, Nothing, genmTraceLineColor.Red, -1)
            End If
            mblnSuppressMessages = False
            mobjSession.SuppressMessages = False
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intSubError, strSubError) ' Will Print a message or write to a Text File
        End Try
    End Sub
End Class
