Option Strict Off
Option Explicit On

Imports System.IO
Imports FOXClientLicense
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage

''' <summary>
''' A project (botflow): its tasks and actions, variables, lists, credentials, connections of every
''' kind, linked projects and properties, with the editor's undo/redo commands. It is kept in its
''' project file as one BinaryFormatter graph of its parts (see modProjectFile).
''' </summary>
Public Class CProject
    Implements IDisposable

#Region "Events"
    ''' <summary>
    ''' These five re-raise the CCommand events through the handlers at the end of the class, so the
    ''' interface listens to the project rather than to its command object.
    ''' </summary>
    Public Event EnableUndoButton As CCommand.EnableUndoButtonEventHandler
    Public Event EnableRedoButton As CCommand.EnableRedoButtonEventHandler
    Public Event ActionsInTaskModified As CCommand.ActionsInTaskModifiedEventHandler
    Public Event ItemsViewModified As CCommand.ItemsViewModifiedEventHandler
    Public Event ProjectPanelModified As CCommand.ProjectPanelModifiedEventHandler

    ''' <summary>
    ''' OpenProject raises this before it reads the file and AfterOpenProject after a good read.
    ''' Neither is raised when opening a linked project.
    ''' </summary>
    Public Event BeforeOpenProject(ByVal strProjectName As String)
    Public Event AfterOpenProject(ByVal strProjectName As String)
    Public Event ReadProjectFailed()
    Public Event BeforeSaveProject()
    Public Event AfterSaveProject()
    Public Event AfterCloseProject(ByVal blnShowHomeScreen As Boolean)
    Public Event AfterSetCurrentTask(ByVal objTask As CTask)
    ''' <summary>
    ''' DeleteTask raises this with the removed task when that task was the current one and
    ''' blnRaiseEvents is set.
    ''' </summary>
    Public Event ClearCurrentTask(ByRef objTask As CTask)
    Public Event CurrentOrStartupTaskChanged()
    Public Event AfterSetErrorTask(ByVal strTaskName As String)
    Public Event AfterSetBeforeTask(ByVal strTaskName As String)
    Public Event AfterSetAfterTask(ByVal strTaskName As String)
    Public Event AfterClearErrorTask(ByVal strTaskName As String)
    Public Event AfterClearBeforeTask(ByVal strTaskName As String)
    Public Event AfterClearAfterTask(ByVal strTaskName As String)
    ''' <summary>
    ''' SetDirty raises this only when the flag goes from clean to dirty. SaveProject raises it with
    ''' False.
    ''' </summary>
    Public Event DirtyChanged(ByVal blnDirty As Boolean)
    Public Event AfterConnectionDeleted(ByVal venmViewCenterView As genmViewCenterView, ByVal strConnectionLetter As String)
    Public Event LookupListDeleted(ByVal strLookupListName As String)
    Public Event EmailAccountChanged(ByVal objEmailAccount As GalvaTor.CEmailAccount, ByVal strOldLetter As String)
    Public Event EmailAccountDeleted(ByVal strLetter As String)
    Public Event EmailAccountPromptForCommonFolders(ByRef objEmailAccount As GalvaTor.CEmailAccount, ByVal lstFolderNames As List(Of String))
    Public Event ClipboardAvailable()
    Public Event ClipboardUnavailable()
    Public Event FTError(ByVal strMsg As String, ByVal strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
    Public Event GetCurrentBotflowID()
    ''' <summary>
    ''' The ByRef parameters let a handler write the text back. GetTargetInfoText passes it on to
    ''' its own caller.
    ''' </summary>
    Public Event GetTargetInfoTextEvent(ByRef objAction As CAction, ByRef strTargetInfoText As String)
    Public Event SetActionSelectionEvent(ByVal blnClearAllSelectedActions As Boolean, ByVal intMoveToActionPtr As Integer, ByVal blnDeselectPrevCurrentAction As Boolean)
    Public Event ShowConvertProjectNotice(ByRef blnOkayToProceed As Boolean, ByVal venmProjectType As genmProjectReadType)
    Public Event ShowConvertProjectAgainNotice(ByRef venmProjectAlreadyConvertedResponse As genmProjectAlreadyConvertedNoticeResponse)
    Public Event ReassignFtpConnectionEvent()
    Public Event ProjectPublishChanged(ByVal blnPublish As Boolean, ByVal blnNewProject As Boolean, ByVal blnRaiseEvents As Boolean)
    Public Event LogHistory(ByVal venmHistoryEventID As genmHistoryEventID, ByVal strDescriptionParam1 As String, ByVal strDescriptionParam2 As String, ByVal strDescriptionParam3 As String,
                            ByVal strDetail1Param1 As String, ByVal strDetail1Param2 As String, ByVal strDetail1Param3 As String,
                            ByVal strDetail2Param1 As String, ByVal strDetail2Param2 As String, ByVal strDetail2Param3 As String,
                            ByVal blnVerifyFile As Boolean, ByVal strAlternatePath As String)
#End Region

    ''' <summary>
    ''' Created once with the project and never replaced. WithEvents ties it to the forwarding
    ''' handlers at the end of the class.
    ''' </summary>
    Private WithEvents mobjCommand As New CCommand
    ''' <summary>
    ''' Every task lookup in this class (Task, TaskByGUID, AddTaskObj, DeleteTask) searches only
    ''' this group.
    ''' </summary>
    Private mobjSystemTaskGroup As New CTaskGroup("System")
    Private mobjTaskGroups As New CTaskGroups(mobjSystemTaskGroup)
    Private mobjProjectProperties As New CProperties
    Private mobjIntegrationPackage As New CIntegrationPackage
    ''' <summary>
    ''' Task roles are stored as names and resolved through Task on every read. An empty string
    ''' means no task holds the role, and a name with no matching task reads as Nothing.
    ''' </summary>
    Private mstrCurrentTaskName As String = ""
    Private mstrStartupTaskName As String = ""
    Private mstrErrorTaskName As String = ""
    Private mstrBeforeTaskName As String = ""
    Private mstrAfterTaskName As String = ""
    Private mstrFullPath As String = ""
    Private mstrProjectName As String = ""
    ''' <summary>
    ''' These two instances are handed to every collection by ShareProjectFlags. A change in any
    ''' collection therefore marks the project itself.
    ''' </summary>
    Private mobjDirty As New CDirty
    Private mobjPublish As New CPublish
    Private mobjVariables As New CVariables
    Private mobjCredentials As New CCredentials
    Private mobjLookupLists As New CLookupLists
    Private mobjFileTemplates As New CFileTemplates
    Private mobjEmailAccounts As New GalvaTor.CEmailAccounts
    Private mobjEmulatorConnections As New FOXTechHllapi.CEmulatorConnections
    Private mobjExcelConnections As New MibeVik.CExcelConnections
    Private mobjFTPConnections As New FOXTechFTP.CFtpConnections
    Private mobjPdfConnections As New FOXTechPDF.CPdfConnections
    Private mobjSlackConnections As New FOXTechSlack.CSlackConnections
    Private mobjSQLConnections As New LandeZa.CSQLConnections
    Private mobjNWCConnections As New IxsaZo.CNWCConnections
    Private mobjSessionSettings As New CSessionSettings
    ''' <summary>
    ''' Filled by the constructor through the LinkedProjects property, not by an initializer, so the
    ''' session settings are passed on.
    ''' </summary>
    Private mobjLinkedProjects As CLinkedProjects

    Public Sub New()
        ' Field initializers have already run when the constructor body starts.
        ' mobjSessionSettings therefore exists when the property setter passes it to the new
        ' linked projects.
        LinkedProjects = New CLinkedProjects
        ' Runs use the live stack until a caller points Stack at TestStack.
        Stack = LiveStack
        mobjSystemTaskGroup.Tasks.Project = Me
        ' Both stacks share the project's single LoopTrackers collection, so loop state is the
        ' same whichever stack is current.
        For Each objStack As CStack In {LiveStack, TestStack}
            objStack.Project = Me
            objStack.LoopTrackers = LoopTrackers
        Next
        ' The collections share no common type here, so the array is typed Object.
        ' ShareProjectFlags reaches Dirty and Publish by late binding, which Option Strict Off
        ' allows.
        For Each objCollection As Object In {mobjVariables, mobjCredentials, mobjLookupLists, mobjFileTemplates, mobjEmailAccounts, mobjEmulatorConnections,
                                             mobjExcelConnections, mobjFTPConnections, mobjPdfConnections, mobjSlackConnections, mobjSQLConnections, mobjNWCConnections}
            ShareProjectFlags(objCollection)
        Next
    End Sub

    ''' <summary>
    ''' A collection the project holds marks the project's Dirty and Publish when it changes.
    ''' </summary>
    Private Sub ShareProjectFlags(ByVal objCollection As Object)
        If objCollection Is Nothing Then Exit Sub
        ' Late bound: a collection without a writable Dirty or Publish member throws
        ' MissingMemberException at run time.
        objCollection.Dirty = mobjDirty
        objCollection.Publish = mobjPublish
    End Sub

#Region "Properties"
    Public Property Diag As CDiag
    Public Property Edition As CEdition
    ''' <summary>
    ''' The stack a run works on. The constructor sets it to LiveStack.
    ''' </summary>
    Public Property Stack As CStack
    Public Property LiveStack As New CStack
    Public Property TestStack As New CStack
    Public Property LoopTrackers As New CLoopTrackers
    Public Property RunSettings As New CRunSettings
    Public Property LanguageEngine As CLanguage
    Public Property ActionsDefs As CActionDefs
    Public Property BuildDef As CBuildDef
    Public Property CurrentUser As CUser
    Public Property Engine_Database As CEngine_Database
    Public Property BotMode As Boolean
    Public Property HasClipboard As Boolean
    Public Property OrignalBotflowID As Integer
    Public Property RemoteProjectID As String
    Public Property SpecialItems As CSpecialItems
    Public Property AfterTaskTurnedOn As Boolean
    Public Property BeforeTaskTurnedOn As Boolean

    Public Property Variables As CVariables
        Get
            Return mobjVariables
        End Get
        Set(ByVal value As CVariables)
            ' A replacement collection is given the project's own Dirty and Publish objects.
            ' Nothing is stored as is and skipped by ShareProjectFlags.
            mobjVariables = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property Credentials As CCredentials
        Get
            Return mobjCredentials
        End Get
        Set(ByVal value As CCredentials)
            mobjCredentials = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property LookupLists As CLookupLists
        Get
            Return mobjLookupLists
        End Get
        Set(ByVal value As CLookupLists)
            mobjLookupLists = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property FileTemplates As CFileTemplates
        Get
            Return mobjFileTemplates
        End Get
        Set(ByVal value As CFileTemplates)
            mobjFileTemplates = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property EmailAccounts As GalvaTor.CEmailAccounts
        Get
            Return mobjEmailAccounts
        End Get
        Set(ByVal value As GalvaTor.CEmailAccounts)
            mobjEmailAccounts = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property EmulatorConnections As FOXTechHllapi.CEmulatorConnections
        Get
            Return mobjEmulatorConnections
        End Get
        Set(ByVal value As FOXTechHllapi.CEmulatorConnections)
            mobjEmulatorConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    ''' <summary>
    ''' A plain auto-property. It is not given the shared Dirty and Publish objects.
    ''' </summary>
    Public Property EmulatorDefs As FOXTechHllapi.CEmulatorDefs
    Public Property ExcelConnections As MibeVik.CExcelConnections
        Get
            Return mobjExcelConnections
        End Get
        Set(ByVal value As MibeVik.CExcelConnections)
            mobjExcelConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property FTPConnections As FOXTechFTP.CFtpConnections
        Get
            Return mobjFTPConnections
        End Get
        Set(ByVal value As FOXTechFTP.CFtpConnections)
            mobjFTPConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property PdfConnections As FOXTechPDF.CPdfConnections
        Get
            Return mobjPdfConnections
        End Get
        Set(ByVal value As FOXTechPDF.CPdfConnections)
            mobjPdfConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property SlackConnections As FOXTechSlack.CSlackConnections
        Get
            Return mobjSlackConnections
        End Get
        Set(ByVal value As FOXTechSlack.CSlackConnections)
            mobjSlackConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property SQLConnections As LandeZa.CSQLConnections
        Get
            Return mobjSQLConnections
        End Get
        Set(ByVal value As LandeZa.CSQLConnections)
            mobjSQLConnections = value
            ShareProjectFlags(value)
        End Set
    End Property
    Public Property NWCConnections As IxsaZo.CNWCConnections
        Get
            Return mobjNWCConnections
        End Get
        Set(ByVal value As IxsaZo.CNWCConnections)
            mobjNWCConnections = value
            ShareProjectFlags(value)
        End Set
    End Property

    Public ReadOnly Property Command As CCommand
        Get
            Return mobjCommand
        End Get
    End Property

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(ByVal value As CDirty)
            ' Only the project's own reference changes here. Collections that already received the
            ' old object through ShareProjectFlags keep marking that one, while SetDirty, open,
            ' save and close use the new one.
            mobjDirty = value
        End Set
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(ByVal value As CPublish)
            mobjPublish = value
        End Set
    End Property

    Public Property SessionSettings As CSessionSettings
        Get
            Return mobjSessionSettings
        End Get
        Set(ByVal value As CSessionSettings)
            mobjSessionSettings = value
            ' Keeps the linked projects on the same session settings as the project.
            If mobjLinkedProjects IsNot Nothing Then mobjLinkedProjects.SessionSettings = value
        End Set
    End Property

    ''' <summary>
    ''' The linked projects get the project's session settings, which they need to open their files.
    ''' </summary>
    Public Property LinkedProjects As CLinkedProjects
        Get
            Return mobjLinkedProjects
        End Get
        Set(ByVal value As CLinkedProjects)
            mobjLinkedProjects = value
            ' Nothing may be stored. Settings are passed only to a real collection.
            If value IsNot Nothing Then value.SessionSettings = mobjSessionSettings
        End Set
    End Property

    Public ReadOnly Property ProjectProperties As CProperties
        Get
            Return mobjProjectProperties
        End Get
    End Property

    Public ReadOnly Property IntegrationPackage As CIntegrationPackage
        Get
            Return mobjIntegrationPackage
        End Get
    End Property

    Public ReadOnly Property TaskGroups As CTaskGroups
        Get
            Return mobjTaskGroups
        End Get
    End Property

    Public ReadOnly Property SystemTaskGroup As CTaskGroup
        Get
            Return mobjSystemTaskGroup
        End Get
    End Property

    Public ReadOnly Property CurrentTaskGroup As CTaskGroup
        Get
            ' The task group collection decides which group is current, even though Task searches
            ' only the system group.
            Return mobjTaskGroups.CurrentTaskGroup
        End Get
    End Property

    ''' <summary>
    ''' The project file's full path; ProjectName follows it (the file name without extension).
    ''' </summary>
    Public Property FullPath As String
        Get
            Return mstrFullPath
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string. An empty path leaves ProjectName as it was; a
            ' path ending in Invoice.prj sets it to Invoice.
            mstrFullPath = If(value, "")
            If mstrFullPath <> "" Then mstrProjectName = Path.GetFileNameWithoutExtension(mstrFullPath)
        End Set
    End Property

    Public Property ProjectName As String
        Get
            Return mstrProjectName
        End Get
        Set(ByVal value As String)
            ' Setting the name does not touch FullPath. The next non-empty FullPath replaces it.
            mstrProjectName = value
        End Set
    End Property

    Public ReadOnly Property CurrentTask As CTask
        Get
            ' Looked up by name on every read, so it is Nothing while the name is empty or while
            ' no task carries it.
            Return Task(mstrCurrentTaskName, Nothing)
        End Get
    End Property

    Public ReadOnly Property StartupTask As CTask
        Get
            Return Task(mstrStartupTaskName, Nothing)
        End Get
    End Property

    Public ReadOnly Property ErrorTask As CTask
        Get
            Return Task(mstrErrorTaskName, Nothing)
        End Get
    End Property

    Public ReadOnly Property BeforeTask As CTask
        Get
            Return Task(mstrBeforeTaskName, Nothing)
        End Get
    End Property

    Public ReadOnly Property AfterTask As CTask
        Get
            Return Task(mstrAfterTaskName, Nothing)
        End Get
    End Property
#End Region

#Region "Tasks"
    ''' <summary>
    ''' The task with this name (case-blind), or Nothing; objTaskGroup gets the group holding it.
    ''' </summary>
    Public Function Task(ByVal strTaskName As String, ByRef objTaskGroup As CTaskGroup) As CTask
        ' An empty or Nothing name returns at once. objTaskGroup is written only when a task is
        ' found and otherwise keeps whatever the caller passed.
        If String.IsNullOrEmpty(strTaskName) Then Return Nothing
        Dim objTask As CTask = mobjSystemTaskGroup.Tasks.Task(strTaskName)
        If objTask IsNot Nothing Then objTaskGroup = mobjSystemTaskGroup
        Return objTask
    End Function

    ''' <summary>
    ''' Unlike Task, this has no empty-string guard; it asks the system group directly.
    ''' </summary>
    Public Function TaskByGUID(ByVal strTaskGUID As String, ByRef objTaskGroup As CTaskGroup) As CTask
        Dim objTask As CTask = mobjSystemTaskGroup.Tasks.TaskByGUID(strTaskGUID)
        If objTask IsNot Nothing Then objTaskGroup = mobjSystemTaskGroup
        Return objTask
    End Function

    Public Function TaskExists(ByVal strTaskName As String) As Boolean
        Return Task(strTaskName, Nothing) IsNot Nothing
    End Function

    ''' <summary>
    ''' Roles are assigned only after the task has been added. When AddTaskObj refuses it, for
    ''' example because the name is taken, no role changes.
    ''' </summary>
    Public Function AddTask(ByVal strTaskName As String, ByVal venmTaskType As genmTaskType, ByVal strTaskNotes As String, ByVal strAfterTaskName As String, ByVal strLinkedProject As String,
                            ByVal blnLinkedToProject As Boolean, ByVal blnIsErrorTask As Boolean, ByVal blnIsBeforeTask As Boolean, ByVal blnIsAfterTask As Boolean, ByVal blnRaiseEvents As Boolean) As Boolean
        Dim objTask As New CTask
        With objTask
            .TaskName = strTaskName
            .TaskType = venmTaskType
            .TaskNotes = strTaskNotes
            .LinkedProject = strLinkedProject
            .LinkedToProject = blnLinkedToProject
        End With
        If Not AddTaskObj(objTask, strAfterTaskName, blnRaiseEvents, "", False) Then Return False
        ' Here the role setter gets blnSetDirty False, but AddTaskObj has already marked the
        ' project dirty.
        If blnIsErrorTask Then SetErrorTask(strTaskName, True, False, False, blnRaiseEvents, "")
        If blnIsBeforeTask Then SetBeforeTask(strTaskName, False, False, blnRaiseEvents, "")
        If blnIsAfterTask Then SetAfterTask(strTaskName, False, False, blnRaiseEvents, "")
        Return True
    End Function

    ''' <summary>
    ''' Adds the task unless its name is taken. The first normal task becomes the startup task, and
    ''' the current one while there is none.
    ''' </summary>
    Public Function AddTaskObj(ByVal objTask As CTask, ByVal strAfterTaskName As String, ByVal blnRaiseEvents As Boolean, ByVal strReserved As String, ByVal blnReserved As Boolean) As Boolean
        ' When the group refuses the task, the method returns False and changes nothing else.
        If Not mobjSystemTaskGroup.Tasks.AddTaskObj(objTask, strAfterTaskName, True) Then Return False
        ' A TaskId of 0 counts as unassigned. The task is already in the group, so Max includes
        ' its own 0. With other ids 3 and 7 it gets 8, and as the only task it gets 1.
        If objTask.TaskId = 0 Then objTask.TaskId = mobjSystemTaskGroup.Tasks.Cast(Of CTask).Max(Function(objEach) objEach.TaskId) + 1
        If objTask.TaskType = genmTaskType.taskNormal Then
            If StartupTask Is Nothing Then mstrStartupTaskName = objTask.TaskName
            If CurrentTask Is Nothing Then mstrCurrentTaskName = objTask.TaskName
        End If
        ' A role flag already set on the added task fills only an empty role. It never takes the
        ' role from a task that already holds it.
        If objTask.IsErrorTask AndAlso ErrorTask Is Nothing Then mstrErrorTaskName = objTask.TaskName
        If objTask.IsBeforeTask AndAlso BeforeTask Is Nothing Then mstrBeforeTaskName = objTask.TaskName
        If objTask.IsAfterTask AndAlso AfterTask Is Nothing Then mstrAfterTaskName = objTask.TaskName
        ' The project is marked dirty even when blnRaiseEvents is False.
        SetDirty()
        Return True
    End Function

    ''' <summary>
    ''' Deletes the task and the mouse sequence tasks its actions own. The current task is then
    ''' Nothing if it was this one.
    ''' </summary>
    Public Function DeleteTask(ByVal strTaskName As String, ByVal blnRaiseEvents As Boolean, ByVal blnPrompt As Boolean) As Boolean
        Dim objTask As CTask = Task(strTaskName, Nothing)
        If objTask Is Nothing Then Return False
        ' A mouse sequence action names its recorded task through SEQGUID. Those tasks are removed
        ' first, and a sequence that names the task being deleted is skipped.
        For Each objAction As CAction In objTask.Actions
            If objAction.ActionType = genmAction.enmActionMouseSequence AndAlso objAction.ExtProp.PropertyExists("SEQGUID") Then
                Dim objSeqTask As CTask = TaskByGUID(CStr(objAction.ExtProp.Value("SEQGUID")), Nothing)
                If objSeqTask IsNot Nothing AndAlso objSeqTask IsNot objTask Then mobjSystemTaskGroup.Tasks.Remove(objSeqTask.TaskName)
            End If
        Next
        ' The role names are not cleared. If the deleted task held a role, that role reads as
        ' Nothing until a task with the same name is added again.
        mobjSystemTaskGroup.Tasks.Remove(objTask.TaskName)
        ' The name comparison ignores case. mstrCurrentTaskName keeps the old name, so CurrentTask
        ' reads Nothing afterwards.
        If blnRaiseEvents AndAlso String.Equals(strTaskName, mstrCurrentTaskName, StringComparison.OrdinalIgnoreCase) Then RaiseEvent ClearCurrentTask(objTask)
        SetDirty()
        Return True
    End Function

    ''' <summary>
    ''' Both events are raised on every successful call, whatever blnRaiseEvents is.
    ''' </summary>
    Public Function SetCurrentTask(ByVal strTaskName As String, ByVal blnRaiseEvents As Boolean, ByVal blnSetDirty As Boolean) As Boolean
        Dim objTask As CTask = Task(strTaskName, Nothing)
        If objTask Is Nothing Then Return False
        ' The stored name is the task's own spelling, not the caller's, so later comparisons see
        ' consistent case.
        mstrCurrentTaskName = objTask.TaskName
        If blnSetDirty Then SetDirty()
        RaiseEvent AfterSetCurrentTask(objTask)
        RaiseEvent CurrentOrStartupTaskChanged()
        Return True
    End Function

    Public Function SetStartupTask(ByVal strTaskName As String, ByVal blnRaiseEvents As Boolean, ByVal blnSetDirty As Boolean, ByVal blnSetCurrent As Boolean, ByVal blnReserved As Boolean) As Boolean
        Dim objTask As CTask = Task(strTaskName, Nothing)
        If objTask Is Nothing Then Return False
        mstrStartupTaskName = objTask.TaskName
        ' With blnSetCurrent the current task moves too, but AfterSetCurrentTask is not raised.
        ' Only CurrentOrStartupTaskChanged is.
        If blnSetCurrent Then mstrCurrentTaskName = objTask.TaskName
        If blnSetDirty Then SetDirty()
        RaiseEvent CurrentOrStartupTaskChanged()
        Return True
    End Function

    ''' <summary>
    ''' Makes the named task the error task; an empty or unknown name leaves the project without one.
    ''' </summary>
    Public Function SetErrorTask(ByVal strTaskName As String, ByVal blnIsErrorTask As Boolean, ByVal blnSetDirty As Boolean, ByVal blnReserved As Boolean, ByVal blnRaiseEvents As Boolean, ByVal strReserved As String) As Boolean
        Dim objOld As CTask = ErrorTask
        If objOld IsNot Nothing Then objOld.IsErrorTask = False
        Dim objTask As CTask = Task(strTaskName, Nothing)
        ' blnIsErrorTask False clears the role even when the name is valid. ClearErrorTask passes
        ' an empty name as well.
        mstrErrorTaskName = If(objTask Is Nothing OrElse Not blnIsErrorTask, "", objTask.TaskName)
        ' AfterClearErrorTask is raised only when some task held the role before. Clearing returns
        ' False.
        If mstrErrorTaskName = "" Then
            If objOld IsNot Nothing Then RaiseEvent AfterClearErrorTask(objOld.TaskName)
            Return False
        End If
        objTask.IsErrorTask = True
        If blnSetDirty Then SetDirty()
        RaiseEvent AfterSetErrorTask(objTask.TaskName)
        Return True
    End Function

    ''' <summary>
    ''' Same steps as SetErrorTask, without the on/off switch: any name that resolves takes the
    ''' role.
    ''' </summary>
    Public Function SetBeforeTask(ByVal strTaskName As String, ByVal blnSetDirty As Boolean, ByVal blnReserved As Boolean, ByVal blnRaiseEvents As Boolean, ByVal strReserved As String) As Boolean
        Dim objOld As CTask = BeforeTask
        If objOld IsNot Nothing Then objOld.IsBeforeTask = False
        Dim objTask As CTask = Task(strTaskName, Nothing)
        mstrBeforeTaskName = If(objTask Is Nothing, "", objTask.TaskName)
        If objTask Is Nothing Then
            If objOld IsNot Nothing Then RaiseEvent AfterClearBeforeTask(objOld.TaskName)
            Return False
        End If
        objTask.IsBeforeTask = True
        If blnSetDirty Then SetDirty()
        RaiseEvent AfterSetBeforeTask(objTask.TaskName)
        Return True
    End Function

    Public Function SetAfterTask(ByVal strTaskName As String, ByVal blnSetDirty As Boolean, ByVal blnReserved As Boolean, ByVal blnRaiseEvents As Boolean, ByVal strReserved As String) As Boolean
        Dim objOld As CTask = AfterTask
        If objOld IsNot Nothing Then objOld.IsAfterTask = False
        Dim objTask As CTask = Task(strTaskName, Nothing)
        mstrAfterTaskName = If(objTask Is Nothing, "", objTask.TaskName)
        If objTask Is Nothing Then
            If objOld IsNot Nothing Then RaiseEvent AfterClearAfterTask(objOld.TaskName)
            Return False
        End If
        objTask.IsAfterTask = True
        If blnSetDirty Then SetDirty()
        RaiseEvent AfterSetAfterTask(objTask.TaskName)
        Return True
    End Function

    Public Sub ClearErrorTask()
        ' Clearing returns before SetDirty is reached, so despite blnSetDirty True this does not
        ' mark the project dirty. The same holds for the two clears below.
        SetErrorTask("", False, True, False, True, "")
    End Sub

    Public Sub ClearBeforeTask()
        SetBeforeTask("", True, False, True, "")
    End Sub

    Public Sub ClearAfterTask()
        SetAfterTask("", True, False, True, "")
    End Sub

    ''' <summary>
    ''' An action is blocked unless the project has an edition that is enabled.
    ''' </summary>
    Public Function IsActionBlocked(ByVal objAction As CAction, ByVal objTask As CTask, ByVal objReserved As Object, ByVal intReserved As Integer) As Boolean
        ' The action and task are not examined. Only the edition decides, and a project with no
        ' edition blocks everything.
        Return Edition Is Nothing OrElse Not Edition.Enabled
    End Function
    ''' <summary>
    ''' The name a mouse sequence task is shown by: the name of the task that holds strKey (its
    ''' "{...}" part) without it; strKey itself when no task or no other text is there.
    ''' </summary>
    Public Function GetMouseSequenceFriendlyName(ByVal strKey As String) As String
        ' Contains and Replace compare with case, and the first task in enumeration order wins.
        ' Example: key "{A1}" in a task named "Login {A1}" gives "Login"; a task named only "{A1}"
        ' is skipped. An empty strKey makes Replace throw ArgumentException.
        For Each objTask As CTask In mobjSystemTaskGroup.Tasks
            If objTask.TaskName.Contains(strKey) Then
                Dim strName As String = objTask.TaskName.Replace(strKey, "").Trim
                If strName <> "" Then Return strName
            End If
        Next
        Return strKey
    End Function

    ''' <summary>
    ''' An import template for an Open Data or Open List action: source type and file (DIModeProp
    ''' and SOURCEFILEPROP, or DATABASETYPE and SOURCEPATH), the Excel sheet or XML table
    ''' (TABLENAME), the output file (DESTFILE, also its token), with the action's version, its data
    ''' read by GetData(blnCreateDefns, blnRaiseEvents, blnCreateRecordSet); a sheet's first row holds
    ''' its field names.
    ''' </summary>
    Public Function CreateImportTemplateFromAction(ByVal objAction As CAction, ByVal blnCreateDefns As Boolean, ByVal blnRaiseEvents As Boolean,
                                                   Optional ByVal blnCreateRecordSet As Boolean = True, Optional ByVal strActionVersion As String = "") As CImportTemplate
        ' The template gets the project's language engine, run settings and session settings, so
        ' it reads data as the project would.
        Dim objTemplate As New CImportTemplate
        objTemplate.LanguageEngine = LanguageEngine
        objTemplate.RunSettings = RunSettings
        objTemplate.SessionSettings = SessionSettings
        objTemplate.CurrentActionVersion = strActionVersion
        With objAction.ExtProp
            ' The presence of DIModeProp alone picks which pair of property names is read. The
            ' action type is not checked.
            If .PropertyExists("DIModeProp") Then
                objTemplate.InputDatabaseType = CType(.Value("DIModeProp"), genmDataSourceType)
                objTemplate.InputFile = CStr(.Value("SOURCEFILEPROP"))
            Else
                objTemplate.InputDatabaseType = CType(.Value("DATABASETYPE"), genmDataSourceType)
                objTemplate.InputFile = CStr(.Value("SOURCEPATH"))
            End If
            If .PropertyExists("TABLENAME") Then
                objTemplate.SheetName = CStr(.Value("TABLENAME"))
                ' TABLENAME fills both the sheet name and the XML table, whichever the source type
                ' uses.
                objTemplate.XMLTable = CStr(.Value("TABLENAME"))
            End If
            If .PropertyExists("DESTFILE") Then
                objTemplate.DatabaseOutfile = CStr(.Value("DESTFILE"))
                ' The output token starts out equal to the output path, and the output type
                ' becomes Access whenever DESTFILE is present.
                objTemplate.DatabaseOutfileToken = objTemplate.DatabaseOutfile
                objTemplate.OutputDatabaseType = genmOutputDatabaseType.odtAccess
            End If
        End With
        ' Only Excel sources are treated as having field names in their first row.
        objTemplate.FieldNamesProvided = (objTemplate.InputDatabaseType = genmDataSourceType.dstEXL)
        ' The data is read before the template is returned, so callers get it already filled.
        objTemplate.GetData(blnCreateDefns, blnRaiseEvents, blnCreateRecordSet)
        Return objTemplate
    End Function
#End Region

    ''' <summary>
    ''' Asks the session (GetTargetInfoTextEvent) for the text that describes the action's target.
    ''' </summary>
    Public Sub GetTargetInfoText(ByRef objAction As CAction, ByRef strTargetInfoText As String)
        ' With no handler attached, strTargetInfoText comes back unchanged.
        RaiseEvent GetTargetInfoTextEvent(objAction, strTargetInfoText)
    End Sub

    ''' <summary>
    ''' A SQL connection's letter changed: actions that used the old letter use the new one.
    ''' </summary>
    Public Sub UpdateSQLLetterInAllActions(ByVal strOldLetter As String, ByVal strNewLetter As String)
        ' The property name must be exactly SQL_LETTER after upper-casing. The stored value is
        ' compared with the old letter without regard to case.
        ReplaceInAllActions(Function(strName) strName = "SQL_LETTER", strOldLetter, strNewLetter)
    End Sub

    ''' <summary>
    ''' A credential was renamed from strOldName: the action values naming it take its new name.
    ''' </summary>
    Public Sub UpdateCredentialNameInAllActions(ByVal objCredential As CCredential, ByVal strOldName As String)
        ' The name check is case-sensitive, so a rename that changes only case still goes through.
        ' ReplaceInAllActions then matches stored values without regard to case.
        If objCredential Is Nothing OrElse String.Equals(objCredential.Name, strOldName) Then Exit Sub
        ' Any property whose upper-cased name starts with CREDENTIAL is checked.
        ReplaceInAllActions(Function(strName) strName.StartsWith("CREDENTIAL"), strOldName, objCredential.Name)
    End Sub

    Private Sub ReplaceInAllActions(ByVal fnIsProperty As Func(Of String, Boolean), ByVal strOldValue As String, ByVal strNewValue As String)
        For Each objTask As CTask In mobjSystemTaskGroup.Tasks
            For Each objAction As CAction In objTask.Actions
                For Each objProperty As CProperty In objAction.ExtProp
                    ' Only String values are compared and replaced. SetDirty runs on each
                    ' replacement but raises DirtyChanged only for the first.
                    If fnIsProperty(UCase(objProperty.Name)) AndAlso TypeOf objProperty.Value Is String AndAlso String.Equals(CStr(objProperty.Value), strOldValue, StringComparison.OrdinalIgnoreCase) Then
                        objProperty.Value = strNewValue
                        SetDirty()
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Re-reads a linked project's items into this project, as an undoable edit.
    ''' </summary>
    Public Sub Command_LinkedProject_Edit(ByVal strName As String, ByVal objLinkedProject As CLinkedProject)
        ' Going through RunNewCommand drops the redo history and, when the edit succeeds, puts it
        ' on the undo stack.
        mobjCommand.RunNewCommand(New CCommand.CLinkedProjects_Edit(Me, strName, objLinkedProject))
    End Sub

#Region "Open, save, close"
    ''' <summary>
    ''' Reads the project file at strProjectPath into this project. The flags after the path are
    ''' the callers' open options; the file is read the same way for all of them, and with
    ''' blnLinkedProject no open events are raised. False when the file is missing or not a
    ''' project file (ReadProjectFailed is raised).
    ''' </summary>
    Public Function OpenProject(ByVal hwndOwner As IntPtr, ByVal strProjectPath As String,
                                Optional ByVal blnBotMode As Boolean = False, Optional ByVal blnOption2 As Boolean = False, Optional ByVal blnOption3 As Boolean = False,
                                Optional ByVal blnOption4 As Boolean = False, Optional ByVal blnOption5 As Boolean = False, Optional ByVal blnOption6 As Boolean = False,
                                Optional ByVal blnOption7 As Boolean = False, Optional ByVal blnOption8 As Boolean = False, Optional ByVal blnLinkedProject As Boolean = False) As Boolean
        Dim objData As Dictionary(Of String, Object) = Nothing
        ' The name is taken from the path before the read so BeforeOpenProject can report it. A
        ' Nothing path gives an empty name.
        Dim strName As String = Path.GetFileNameWithoutExtension(If(strProjectPath, ""))
        If Not blnLinkedProject Then RaiseEvent BeforeOpenProject(strName)
        Try
            ' A missing file or a bad path throws inside the Try and is logged. objData then stays
            ' Nothing, and so does a graph that TryCast cannot turn into a dictionary.
            Using objStream As New FileStream(strProjectPath, FileMode.Open, FileAccess.Read)
                objData = TryCast(modProjectFile.NewFormatter().Deserialize(objStream), Dictionary(Of String, Object))
            End Using
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, ex.Message)
        End Try
        ' The file-mark key is what makes the dictionary count as a project file. The project open
        ' now is not touched until this check passes.
        If objData Is Nothing OrElse Not objData.ContainsKey(modProjectFile.gstrFILE_MARK) Then
            RaiseEvent ReadProjectFailed()
            Return False
        End If
        ' Clearing happens only after a good read, so a failed open keeps the current project. The
        ' undo and redo stacks are not cleared here.
        ClearProject()
        modProjectFile.ReadProject(Me, objData)
        ' The path is set after ReadProject, so ProjectName ends up as the file name whatever the
        ' read put there.
        FullPath = strProjectPath
        ' Filling the collections can mark the project dirty, so the flag is reset here.
        ' DirtyChanged is not raised.
        mobjDirty.Dirty = False
        If Not blnLinkedProject Then
            ' The startup task becomes current with events and without dirtying. Linked projects
            ' skip this and the open event.
            If StartupTask IsNot Nothing Then SetCurrentTask(mstrStartupTaskName, True, False)
            RaiseEvent AfterOpenProject(mstrProjectName)
        End If
        Return True
    End Function

    Public Function OpenProject(ByVal strProjectPath As String, ByVal blnBotMode As Boolean) As Boolean
        ' No owner window and none of the other options are passed.
        Return OpenProject(IntPtr.Zero, strProjectPath, blnBotMode)
    End Function

    ''' <summary>
    ''' Writes the project to FullPath and clears the dirty flag.
    ''' </summary>
    Public Function SaveProject(Optional ByVal blnOption1 As Boolean = False, Optional ByVal blnOption2 As Boolean = False, Optional ByVal blnOption3 As Boolean = False) As Boolean
        ' Without a path nothing is written and no events are raised.
        If mstrFullPath = "" Then Return False
        RaiseEvent BeforeSaveProject()
        Try
            ' FileMode.Create truncates an existing file before the new graph is written.
            Using objStream As New FileStream(mstrFullPath, FileMode.Create, FileAccess.Write)
                modProjectFile.NewFormatter().Serialize(objStream, modProjectFile.WriteProject(Me))
            End Using
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, ex.Message)
            ' On failure the project stays dirty, and neither DirtyChanged nor AfterSaveProject is
            ' raised.
            Return False
        End Try
        mobjDirty.Dirty = False
        RaiseEvent DirtyChanged(False)
        RaiseEvent AfterSaveProject()
        Return True
    End Function

    ''' <summary>
    ''' Closes the project: with blnSave a changed project is saved first; with blnPrompt the user
    ''' is asked, and Cancel keeps it open (False).
    ''' </summary>
    Public Function CloseProject(Optional ByVal blnShowHomeScreen As Boolean = False, Optional ByVal blnPrompt As Boolean = False, Optional ByVal blnSave As Boolean = False,
                                 Optional ByVal blnOption4 As Boolean = False, Optional ByVal blnOption5 As Boolean = False) As Boolean
        ' A clean project closes without asking or saving, whatever the flags are.
        If mobjDirty.Dirty Then
            If blnPrompt Then
                ' The answer replaces the blnSave passed in. Yes saves, No closes without saving,
                ' and Cancel returns before anything is cleared.
                Select Case MsgBox("Save the changes to " & mstrProjectName & "?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                    Case MsgBoxResult.Cancel : Return False
                    Case MsgBoxResult.Yes : blnSave = True
                    Case Else : blnSave = False
                End Select
            End If
            ' A failed save keeps the project open and returns False.
            If blnSave AndAlso Not SaveProject() Then Return False
        End If
        ClearProject()
        ' The undo and redo history is dropped with the project, so no command from it is left to
        ' run.
        mobjCommand.ClearStacks()
        ' The fields are cleared directly, because the FullPath setter leaves ProjectName
        ' unchanged for an empty path.
        mstrFullPath = ""
        mstrProjectName = ""
        mobjDirty.Dirty = False
        RaiseEvent AfterCloseProject(blnShowHomeScreen)
        Return True
    End Function

    ''' <summary>
    ''' Empties the project: tasks, properties and every collection.
    ''' </summary>
    Public Sub ClearProject()
        ' The undo stacks and FullPath are left alone here. CloseProject clears those, and
        ' OpenProject sets FullPath.
        mobjSystemTaskGroup.Tasks.Clear()
        mstrCurrentTaskName = ""
        mstrStartupTaskName = ""
        mstrErrorTaskName = ""
        mstrBeforeTaskName = ""
        mstrAfterTaskName = ""
        ' New instances replace the old ones, so references handed out earlier keep the old
        ' contents.
        mobjProjectProperties = New CProperties
        mobjIntegrationPackage = New CIntegrationPackage
        modProjectFile.ClearCollections(Me)
    End Sub

    ''' <summary>
    ''' Stores the names as given. It neither checks that the tasks exist nor sets their role flags,
    ''' and the current task is not included.
    ''' </summary>
    Friend Sub SetTaskRoles(ByVal strStartup As String, ByVal strError As String, ByVal strBefore As String, ByVal strAfter As String)
        mstrStartupTaskName = strStartup
        mstrErrorTaskName = strError
        mstrBeforeTaskName = strBefore
        mstrAfterTaskName = strAfter
    End Sub

    Friend Sub SetContents(ByVal objProperties As CProperties, ByVal objIntegrationPackage As CIntegrationPackage)
        mobjProjectProperties = objProperties
        mobjIntegrationPackage = objIntegrationPackage
    End Sub

    ''' <summary>
    ''' The order is startup, error, before, after, the same as the parameters of SetTaskRoles.
    ''' </summary>
    Friend ReadOnly Property TaskRoleNames As String()
        Get
            Return {mstrStartupTaskName, mstrErrorTaskName, mstrBeforeTaskName, mstrAfterTaskName}
        End Get
    End Property

    ''' <summary>
    ''' DirtyChanged is raised only on the change from clean to dirty, while RequiresPublishing is
    ''' set on every call.
    ''' </summary>
    Private Sub SetDirty()
        If mobjDirty IsNot Nothing AndAlso Not mobjDirty.Dirty Then
            mobjDirty.Dirty = True
            RaiseEvent DirtyChanged(True)
        End If
        If mobjPublish IsNot Nothing Then mobjPublish.RequiresPublishing = True
    End Sub
#End Region

#Region "Command events"
    ''' <summary>
    ''' These handlers pass each CCommand event on unchanged to the project's own listeners.
    ''' </summary>
    Private Sub mobjCommand_EnableUndoButton(ByVal blnEnabled As Boolean) Handles mobjCommand.EnableUndoButton
        RaiseEvent EnableUndoButton(blnEnabled)
    End Sub

    Private Sub mobjCommand_EnableRedoButton(ByVal blnEnabled As Boolean) Handles mobjCommand.EnableRedoButton
        RaiseEvent EnableRedoButton(blnEnabled)
    End Sub

    Private Sub mobjCommand_ActionsInTaskModified(ByVal strTaskGUID As String, ByVal lstActionIndexesToBeSelected As List(Of Integer)) Handles mobjCommand.ActionsInTaskModified
        RaiseEvent ActionsInTaskModified(strTaskGUID, lstActionIndexesToBeSelected)
    End Sub

    Private Sub mobjCommand_ItemsViewModified(ByVal venmModifiedView As genmViewCenterView, ByVal lstViewIndexesModified As List(Of String)) Handles mobjCommand.ItemsViewModified
        RaiseEvent ItemsViewModified(venmModifiedView, lstViewIndexesModified)
    End Sub

    Private Sub mobjCommand_ProjectPanelModified(ByVal strResult As String) Handles mobjCommand.ProjectPanelModified
        RaiseEvent ProjectPanelModified(strResult)
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the command object is disposed. It drops its undo and redo stacks.
        mobjCommand.Dispose()
    End Sub

End Class
