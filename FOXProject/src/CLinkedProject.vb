' Represents a linked project: its name, path and notes, a per-view map of modules with link
' flags, and the linked project itself, opened on demand. Reading Project builds a CProject wired
' to this object's Diag, Edition, LanguageEngine and SessionSettings, then opens it from Path.
' CloseProject and Dispose release that project. Only Name, Path, ImportInfo and Notes are
' serialized, so the service objects must be assigned again before the project is reopened. Copy
' rebuilds the import map from another instance and takes its other settings.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports FOXDiag
Imports FOXClientLicense
Imports FOXCore
Imports FOXEnum
Imports FOXLanguage
Imports FOXTechBrowser
Imports GalvaTor
Imports MibeVik
Imports FOXTechFTP
Imports FOXTechHllapi
Imports IxsaZo
Imports FOXTechPDF
Imports FOXTechSAP
Imports FOXTechSlack
Imports LandeZa

<Serializable>
Public Class CLinkedProject
    Implements ISerializable
    Implements IDisposable

    ''' <summary>
    ''' These key strings name the entries written by GetObjectData and matched in the
    ''' deserialization constructor. Renaming one means entries stored under the old name are
    ''' skipped on load, and the field is left Nothing.
    ''' </summary>
    Private Const mstrKEY_NAME As String = "Name"
    Private Const mstrKEY_PATH As String = "Path"
    Private Const mstrKEY_IMPORTINFO As String = "ImportInfo"
    Private Const mstrKEY_NOTES As String = "Notes"

    Private mobjDiag As CDiag
    Private mobjDirty As CDirty
    Private mobjSessionSettings As CSessionSettings
    Private mobjEdition As CEdition
    Private mobjPublish As CPublish

    Private mstrName As String
    Private mstrPath As String
    ''' <summary>
    ''' Stays Nothing until Project is read or OpenProject succeeds. It goes back to Nothing when
    ''' opening fails or the project is closed.
    ''' </summary>
    Private mobjProject As CProject

    ''' <summary>
    ''' Maps each view to two lists read index by index: Item1 holds the module entries, and Item2
    ''' holds a flag for each entry. An entry whose flag is True counts as linked.
    ''' </summary>
    Private mobjImportInfo As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
    Private mstrNotes As String
    Private mobjLanguage As CLanguage

    Private mblnDisposedValue As Boolean 'To detect redundant calls to IDisposable


#Region "Properties"

    Public Property Diag() As CDiag
        Get
            Diag = mobjDiag
        End Get
        Set
            mobjDiag = Value
        End Set
    End Property

    Public Property Dirty() As CDirty
        Get
            Dirty = mobjDirty
        End Get
        Set
            mobjDirty = Value
        End Set
    End Property

    Public Property Edition() As CEdition
        Get
            Edition = mobjEdition
        End Get
        Set
            mobjEdition = Value
        End Set
    End Property

    Public Property LanguageEngine() As CLanguage
        Get
            LanguageEngine = mobjLanguage
        End Get
        Set
            mobjLanguage = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts the True flags across every view and ignores Item1. For example, views with flags
    ''' [True, False] and [True] give 2. With no map, the count is 0.
    ''' </summary>
    Public ReadOnly Property LinkedItems() As Integer
        Get
            Dim intCount As Integer = 0

            If mobjImportInfo IsNot Nothing Then
                ' This loop cycles thru all VCs and will accumulate the total number of linked modules
                ' ImportInfo.Keys is the generic enumerator of the Dictionary of all the VCs
                For Each eVC In mobjImportInfo.Keys
                    For intMODULE As Integer = 0 To mobjImportInfo(eVC).Item2.Count - 1
                        If mobjImportInfo(eVC).Item2(intMODULE) = True Then
                            intCount += 1
                        End If
                    Next intMODULE
                Next eVC
            End If

            LinkedItems = intCount
        End Get
    End Property

    Public Property Name() As String
        Get
            Name = mstrName
        End Get
        Set
            mstrName = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Notes = mstrNotes
        End Get
        Set
            mstrNotes = Value
        End Set
    End Property

    Public Property ImportInfo() As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
        Get
            ImportInfo = mobjImportInfo
        End Get
        Set
            mobjImportInfo = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Path = mstrPath
        End Get
        Set
            mstrPath = Value
        End Set
    End Property

    Public Property Publish() As CPublish
        Get
            Publish = mobjPublish
        End Get
        Set
            mobjPublish = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens the project on first read. If OpenProject fails, mobjProject stays Nothing, so this
    ''' returns Nothing and the next read tries to open it again.
    ''' </summary>
    Public ReadOnly Property Project() As CProject
        Get
            If mobjProject Is Nothing Then
                OpenProject()
            End If

            Project = mobjProject
        End Get
    End Property

    Public Property SessionSettings() As CSessionSettings
        Get
            SessionSettings = mobjSessionSettings
        End Get
        Set
            mobjSessionSettings = Value
        End Set
    End Property

#End Region

#Region "Standard IDisposable methods"

    ''' <summary>
    ''' Writes only the four keyed fields. Diag, Dirty, SessionSettings, Edition, Publish,
    ''' LanguageEngine and the open project are not stored.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        If info Is Nothing Then Throw New ArgumentNullException("info")

        info.AddValue(mstrKEY_NAME, mstrName, GetType(String))
        info.AddValue(mstrKEY_PATH, mstrPath, GetType(String))
        info.AddValue(mstrKEY_IMPORTINFO, mobjImportInfo, GetType(Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))))
        info.AddValue(mstrKEY_NOTES, mstrNotes, GetType(String))
    End Sub

    ''' <summary>
    ''' Walks the stored entries and restores only those whose name matches a known key; other names
    ''' are ignored. Public New() is not run here, so a key absent from the stream leaves its field
    ''' Nothing rather than an empty string.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        If info Is Nothing Then Throw New ArgumentNullException("info")

        ' Reset the property value using the GetValue method.
        Dim e As SerializationInfoEnumerator = info.GetEnumerator()

        Do While e.MoveNext()
            Select Case e.Name
                Case mstrKEY_NAME
                    mstrName = info.GetString(mstrKEY_NAME)
                Case mstrKEY_PATH
                    mstrPath = info.GetString(mstrKEY_PATH)
                Case mstrKEY_IMPORTINFO
                    mobjImportInfo = DirectCast(info.GetValue(mstrKEY_IMPORTINFO, GetType(Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean))))), Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean))))
                Case mstrKEY_NOTES
                    mstrNotes = info.GetString(mstrKEY_NOTES)
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Starts with empty strings and no import map or project. An error here is printed and
    ''' execution continues with the next statement.
    ''' </summary>
    Public Sub New()
        'Called when object is created

        On Error GoTo LOCAL_ERROR

        mstrName = ""
        mstrPath = ""
        mstrNotes = ""
        mobjImportInfo = Nothing
        mobjProject = Nothing

        Exit Sub

LOCAL_ERROR:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    'IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)

        On Error GoTo LOCAL_ERROR

        ' The flag makes repeat calls do nothing beyond setting the flag again.
        If Not Me.mblnDisposedValue Then

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod())
                If blnDisposing Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically")
                Else
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                End If
            End If

            mobjDirty = Nothing


            ' CloseProject runs while mobjDiag is still set, so its enter and exit traces are
            ' written. Diag is cleared last for the same reason, after the exit trace below.
            CloseProject()
            mobjProject = Nothing

            If mobjImportInfo IsNot Nothing Then
                mobjImportInfo.Clear()
                mobjImportInfo = Nothing
            End If

            mobjSessionSettings = Nothing
            mobjEdition = Nothing
            mobjPublish = Nothing

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod())
            End If
            mobjDiag = Nothing

        End If
        Me.mblnDisposedValue = True

        ' From here on, any error is ignored instead of being sent to the handler below.
        On Error Resume Next

        Exit Sub

LOCAL_ERROR:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next


    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True records in the trace that disposal was requested explicitly.
        ' SuppressFinalize then tells the garbage collector that no finalizer needs to run for
        ' this object.
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

#End Region

    Public Sub CloseProject()

        ' The thread id is captured before the error handler is armed, and it is passed to the
        ' enter and exit traces.
        Dim lngTHREADID As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        On Error GoTo LOCAL_ERROR

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), , , lngTHREADID)
        End If

        ' If ClearProject raises, the error is logged and execution resumes at the next line, so
        ' the reference is still dropped.
        If mobjProject IsNot Nothing Then
            mobjProject.ClearProject()
            mobjProject = Nothing
        End If

        ' Errors from the exit trace or the forced collection below are ignored and never reach
        ' the handler.
        On Error Resume Next

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), , , lngTHREADID)
        End If

        ' A full collection is forced right after the project reference is released.
        GC.Collect()

        Exit Sub

LOCAL_ERROR:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Sub

    Public Function Copy(ByVal objSourceLinkedProject As CLinkedProject) As Boolean

        Dim intERR_NUM As Integer
        Dim strERR_DESCRIPTION As String

        On Error GoTo LOCAL_ERROR

        Copy = False
        ' A Nothing source returns False and leaves this instance unchanged.
        If objSourceLinkedProject Is Nothing Then Exit Function

        With objSourceLinkedProject

            ' LanguageEngine, Name, Path and Notes are assigned from the source. Diag is not taken
            ' from the source, and neither is its open project. A later read of Project here opens
            ' the project afresh from the copied Path.
            Me.LanguageEngine = .LanguageEngine
            Me.Name = .Name
            Me.Path = .Path
            Me.Notes = .Notes
            ' The dictionary and both lists are rebuilt, so changing this copy's flags or
            ' lists leaves the source unchanged. The module entries themselves are added as
            ' they are, not cloned.
            ' A source without an import map gives a copy without one. Other errors are logged
            ' and execution resumes at the next statement, so Copy returns True whenever the
            ' source is not Nothing, even if a step here raised.
            Me.ImportInfo = Nothing
            If .ImportInfo IsNot Nothing Then
            Me.ImportInfo = New Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
            For Each eVC In .ImportInfo.Keys
                Dim objTuple As New Tuple(Of List(Of Object), List(Of Boolean))(New List(Of Object), New List(Of Boolean))
                ' The loop runs over Item1's count and reads Item2 at the same index, so each copy
                ' keeps the entry-to-flag pairing of the source.
                For intMODULE As Integer = 0 To .ImportInfo(eVC).Item1.Count - 1
                    objTuple.Item1.Add(.ImportInfo(eVC).Item1.Item(intMODULE))
                    objTuple.Item2.Add(.ImportInfo(eVC).Item2.Item(intMODULE))
                Next intMODULE
                Me.ImportInfo.Add(eVC, objTuple)
            Next eVC
            End If
            ' Dirty, SessionSettings, Edition and Publish are assigned from the source's
            ' properties as they are.
            Me.Dirty = objSourceLinkedProject.Dirty
            Me.SessionSettings = .SessionSettings
            Me.Edition = .Edition
            Me.Publish = .Publish

        End With

        Copy = True

        Exit Function

LOCAL_ERROR:
        intERR_NUM = Err.Number
        strERR_DESCRIPTION = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Function

    Public Function OpenProject() As Boolean

        Dim lngTHREADID As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Dim blnRETVAL As Boolean = False
        Dim intERR_NUM As Integer
        Dim strERR_DESCRIPTION As String

        On Error GoTo LOCAL_ERROR

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), , , lngTHREADID)
        End If

        ' Any project already open is cleared before it is replaced. Calling this again reloads
        ' the project rather than reusing the open one.
        If mobjProject IsNot Nothing Then
            mobjProject.ClearProject()
        End If

        mobjProject = New CProject

        With mobjProject

            ' A single tracker object is given to both the stack and the project, so both see the
            ' same loop state.
            Dim objLoop As New CLoopTrackers

            ' Diag, Edition, LanguageEngine and SessionSettings come from this instance. Dirty,
            ' the stack, the run settings and every connection collection are new for each open.
            .Diag = mobjDiag
            .Edition = mobjEdition
            .Dirty = New CDirty
            .Stack = New CStack
            .Stack.LoopTrackers = objLoop
            ' The stack is given a reference back to the project that owns it.
            .Stack.Project = mobjProject
            .RunSettings = New CRunSettings
            .LanguageEngine = mobjLanguage
            .LoopTrackers = objLoop
            .SessionSettings = mobjSessionSettings
            .FileTemplates = New CFileTemplates
            .LookupLists = New CLookupLists
            .Variables = New CVariables
            .EmailAccounts = New CEmailAccounts
            .EmailAccounts.Diag = mobjDiag
            .EmulatorConnections = New CEmulatorConnections
            .EmulatorConnections.EmulatorDefs = New FOXTechHllapi.CEmulatorDefs
            .ExcelConnections = New CExcelConnections
            .ExcelConnections.ExcelApps = New CExcelApps
            .FTPConnections = New CFtpConnections
            .PdfConnections = New CPdfConnections
            .PdfConnections.PdfDocs = New CPdfDocs
            .Credentials = New CCredentials
            .SlackConnections = New CSlackConnections
            .SQLConnections = New CSQLConnections
            .LinkedProjects = New CLinkedProjects
            .NWCConnections = New IxsaZo.CNWCConnections
            ' The project is opened from mstrPath using the session's application handle. If
            ' SessionSettings is Nothing, this line raises, the handler logs the error, and
            ' execution resumes with blnRETVAL still False.
            blnRETVAL = .OpenProject(mobjSessionSettings.FTAppHandle, mstrPath, False, False, False, False, False, False, False, False, True)

        End With

        ' On failure, the partly built project is cleared and dropped, so Project returns Nothing
        ' and later reads retry the open.
        If blnRETVAL = False Then
            mobjProject.ClearProject()
            mobjProject = Nothing
        End If

        ' Errors in setting the result or writing the exit trace are ignored from here on.
        On Error Resume Next

        'Set function's value
        OpenProject = blnRETVAL

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), , , lngTHREADID)
        End If

        Exit Function

LOCAL_ERROR:
        intERR_NUM = Err.Number
        strERR_DESCRIPTION = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

    End Function

End Class
