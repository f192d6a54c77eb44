Option Strict On
Option Explicit On

Imports System.Reflection
Imports FOXCollection
Imports FOXDiag
Imports FOXEnum
Imports FOXWin32

''' <summary>
''' Class contains a full list of all defined host emulators including the necessary list of defined attributes to connect
''' to the emulator selected, determine it properties and send it commands.  All EmulatorDef objects should be added to the
''' EmulatorDefs collection object.
''' </summary>
Public Class CEmulatorDefs
    Inherits CGeneric_Collection
    Implements IDisposable

#Region "Member Variables"

    '   Diag Object
    Private mobjDiag As CDiag

#End Region

#Region "Other Member Variables"

    '   Current Valrelix EmulatorDef Version and Date (must be updated everytime a change takes place - Add new defs or importand changes)
    Private mstrValrelixDefsVersion As String = "12.0.7"
    ''' <summary>
    ''' Converted to UTC and then to text in the current culture's format, so the stored string
    ''' depends on the machine's time zone and regional settings.
    ''' </summary>
    Private mstrValrelixDefsDate As String = New Date(2017, 1, 19).ToUniversalTime().ToString

    ''' <summary>
    ''' Set once Dispose has run, so later calls do nothing.
    ''' </summary>
    Private mblnDisposedValue As Boolean

#End Region

#Region "Member Properties"

    ''' <summary>
    ''' Number of elements in the collection.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides ReadOnly Property Count As Integer
        Get
            'MANUAL ENTRY START
            Return MyBase.Count
            'MANUAL ENTRY END
        End Get
    End Property

    ''' <summary>
    ''' Set or Return the Diag object to write error and trace messages to (if set).
    ''' </summary>
    ''' <returns>FOXEnum.CDiag</returns>
    Public Property Diag As CDiag
        Get
            'MANUAL ENTRY START
            Return mobjDiag
            'MANUAL ENTRY END
        End Get
        Set(ByVal value As CDiag)
            'MANUAL ENTRY START
            mobjDiag = value
            'MANUAL ENTRY END
        End Set
    End Property

    ''' <summary>
    ''' Retrieve the element at the specified position. (for default member, index argument can be omitted)
    ''' </summary>
    ''' <param name="intPositionIndex"></param>
    ''' <returns>CEmulatorDef</returns>
    <System.Runtime.CompilerServices.IndexerName("EmulatorDef")>
    Default Public ReadOnly Property Item(ByVal intPositionIndex As Integer) As CEmulatorDef
        Get
            'MANUAL ENTRY START
            If MyBase.ItemExists(intPositionIndex) Then
                ' A missing position returns Nothing rather than raising.
                Return CType(MyBase.ItemByIndex(intPositionIndex), CEmulatorDef)
            Else
                Return Nothing
            End If
            'MANUAL ENTRY END
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the element at the specified position. (for default member, index argument can be omitted)
    ''' </summary>
    ''' <param name="strKey"></param>
    ''' <returns>CEmulatorDef</returns>
    <System.Runtime.CompilerServices.IndexerName("EmulatorDef")>
    Default Public ReadOnly Property Item(ByVal strKey As String) As CEmulatorDef
        Get
            'MANUAL ENTRY START
            If MyBase.ItemExists(strKey) Then
                ' A missing key returns Nothing rather than raising.
                Return CType(MyBase.ItemByKey(strKey), CEmulatorDef)
            Else
                Return Nothing
            End If
            'MANUAL ENTRY END
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the element based on searching for a particular emulator type
    ''' </summary>
    ''' <param name="venmEmulatorType"></param>
    ''' <returns>CEmulatorDef</returns>
    <System.Runtime.CompilerServices.IndexerName("EmulatorDef")>
    Default Public ReadOnly Property Item(ByVal venmEmulatorType As genmEmulatorType) As CEmulatorDef
        Get
            'MANUAL ENTRY START
            Dim i As Integer
            Dim EmulatorDef As CEmulatorDef = Nothing
            Dim EmulatorTypeFound As Boolean = False

            ' Positions are one-based here, running from 1 to Count.
            For i = 1 To MyBase.Count
                EmulatorDef = If(MyBase.ItemExists(i), CType(MyBase.ItemByIndex(i), CEmulatorDef), Nothing)
                If EmulatorDef IsNot Nothing AndAlso EmulatorDef.EmulatorType = venmEmulatorType Then
                    EmulatorTypeFound = True
                    Exit For
                End If
            Next i

            ' Without this reset, the last definition examined would be returned even though
            ' its type did not match.
            If EmulatorTypeFound = False Then
                If EmulatorDef IsNot Nothing Then
                    EmulatorDef = Nothing
                End If
            End If

            Return EmulatorDef
            'MANUAL ENTRY END
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Constructor with no parameters. Populates this collection with the standard list of emulators.
    ''' </summary>
    Public Sub New()
        'MANUAL ENTRY START

        On Error GoTo ErrorHandler

        'Populate this collection with the standard list of emulators
        RefreshEmulatorDefs()

        Exit Sub

ErrorHandler:
        'An error occurred so report it
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        ' Resume Next carries on after the failing statement, so construction completes with
        ' whatever definitions were loaded before the error.
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Cleanup after this object.
    ''' </summary>
    ''' <param name="blnDisposing"></param>
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        'MANUAL ENTRY START

        On Error GoTo ErrorHandler

        ' Repeated Dispose calls skip the cleanup.
        If Not mblnDisposedValue Then

            ' Tracing happens while mobjDiag is still set, because it is released at the end
            ' of cleanup.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod)
                If blnDisposing Then
                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically")
                Else
                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                End If
            End If

            'Remove all objects from this collection and Dispose them
            ClearCollection(True)

            ' This must run before mobjDiag is set to Nothing below.
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod)
            End If

            '   Finally...
            mobjDiag = Nothing
        End If

        mblnDisposedValue = True

        On Error Resume Next

        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' This code added by Visual Basic to correctly implement the disposable pattern.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        'MANUAL ENTRY START

        'Do Not change this code.  Put cleanup code in the Dispose procedure above.
        Dispose(True)
        ' Cleanup has already run, so the runtime need not finalize this object.
        GC.SuppressFinalize(Me)

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Initialize the collection
    ''' </summary>
    Public Sub RefreshEmulatorDefs()
        'MANUAL ENTRY START

        On Error GoTo ErrorHandler

        'Remove all objects from this collection and dispose each of them
        ClearCollection(True)

        'First setup the standard list of EmulatorDefs
        SetupEmulatorDefs()

        'Then Add any Custom EmulatorDefs
        For Each objEmulatorDef As CEmulatorDef In GetCustomEmulatorObjects()
            ' Custom definitions are appended after the built-in ones and take higher
            ' positions. Conflict resolution and the first-match lookups by type depend on
            ' that order.
            Add(objEmulatorDef)
        Next

        'Resolve EmulatorDef Conflicts
        ResolveDefConflicts()

        'Determine the number of Emulator Defs with the same ExeFileName
        DetermineNumOfEmulDefsWithSameExeFileName()

        'On Error GoTo 0
        On Error Resume Next

        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        ' Resume Next goes on to the following step, so a failure in one step still lets the
        ' remaining steps run on whatever was loaded.
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Remove the element at the specified position.  Carefully dispose of it first.
    ''' </summary>
    ''' <param name="intPositionIndex"></param>
    ''' <returns></returns>
    Public Function RemoveByIndex(ByVal intPositionIndex As Integer) As Boolean
        'MANUAL ENTRY START
        Dim objEmulatorDef As CEmulatorDef

        On Error GoTo ErrorHandler

        RemoveByIndex = False

        ' Item returns Nothing for a position that does not exist, so an out-of-range index
        ' returns False without raising.
        objEmulatorDef = Me.Item(intPositionIndex)
        If objEmulatorDef IsNot Nothing Then
            'Carefully dispose of this object before removing it from the collection
            objEmulatorDef.Dispose()
            objEmulatorDef = Nothing

            'Remove the item from the collection
            RemoveAt(intPositionIndex)

            ' This is set only after RemoveAt completes, so an error anywhere earlier leaves
            ' the result False.
            RemoveByIndex = True
        End If

ErrorHandlerFinal:
        'On Error GoTo 0
        On Error Resume Next

        objEmulatorDef = Nothing

        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        ' Resuming at ErrorHandlerFinal skips the remaining steps, so a failed dispose or
        ' removal is not retried.
        Resume ErrorHandlerFinal

        'MANUAL ENTRY END
    End Function

    ''' <summary>
    ''' Create and add a list of EmulatorDef classes 
    ''' </summary>
    ''' <param name="strEmulatorName"></param>
    ''' <param name="venmEmulatorType"></param>
    ''' <param name="blnVerifyExeFileName"></param>
    ''' <param name="strExeFileName"></param>
    ''' <param name="strAlternateExeFileName"></param>
    ''' <param name="blnVerifyDisplayClassName"></param>
    ''' <param name="strDisplayClassName"></param>
    ''' <param name="venmDisplayClassNameMatchType"></param>
    ''' <param name="blnDisplayWndIsAChildWindow"></param>
    ''' <param name="blnVerifyContainerClassName"></param>
    ''' <param name="strContainerClassName"></param>
    ''' <param name="venmContainerClassNameMatchType"></param>
    ''' <param name="venmHllapiType"></param>
    ''' <param name="strHllapiFileName"></param>
    ''' <param name="blnUseRelativeHllapiFilePath"></param>
    ''' <param name="strHllapiFilePath"></param>
    ''' <param name="blnPComm4Default"></param>
    ''' <param name="blnStartupFunction"></param>
    ''' <param name="venmHorizontalAlignment"></param>
    ''' <param name="venmVerticalAlignment"></param>
    ''' <param name="venmCoordinatesReturned"></param>
    Public Sub AddEmulatorDef(ByVal strEmulatorName As String,
                              ByVal venmEmulatorType As genmEmulatorType,
                              ByVal blnVerifyExeFileName As Boolean,
                              ByVal strExeFileName As String,
                              ByVal strAlternateExeFileName As String,
                              ByVal blnVerifyDisplayClassName As Boolean,
                              ByVal strDisplayClassName As String,
                              ByVal venmDisplayClassNameMatchType As genmClassNameMatchType,
                              ByVal blnDisplayWndIsAChildWindow As Boolean,
                              ByVal blnVerifyContainerClassName As Boolean,
                              ByVal strContainerClassName As String,
                              ByVal venmContainerClassNameMatchType As genmClassNameMatchType,
                              ByVal venmHllapiType As genmHllapiType,
                              ByVal strHllapiFileName As String,
                              ByVal blnUseRelativeHllapiFilePath As Boolean,
                              ByVal strHllapiFilePath As String,
                              ByVal blnPComm4Default As Boolean,
                              ByVal blnStartupFunction As Boolean,
                              ByVal venmHorizontalAlignment As genmColumnHorizontalAlignment,
                              ByVal venmVerticalAlignment As genmRowVerticalAlignment,
                              ByVal venmCoordinatesReturned As genmEmulCoordinates,
                              Optional ByVal strVersion As String = "",
                              Optional ByVal strModifiedDate As String = "")
        'MANUAL ENTRY START

        Dim objEmulDef As CEmulatorDef

        On Error GoTo ErrorHandler

        objEmulDef = New CEmulatorDef
        Dim objTargetHelper As New CWinTargetHelper
        objTargetHelper.Diag = mobjDiag

        'If no specific EmulatorDef version was provided (most likely) then use the default Valrelix version
        If String.IsNullOrEmpty(strVersion) = True Then strVersion = mstrValrelixDefsVersion

        'If no specific EmulatorDef modified date was provided (most likely) then use the default Valrelix modified date
        If String.IsNullOrEmpty(strModifiedDate) = True Then strModifiedDate = mstrValrelixDefsDate

        With objEmulDef
            .Diag = mobjDiag
            .Version = strVersion
            .ModifiedDate = strModifiedDate
            .EmulatorName = strEmulatorName
            .EmulatorType = venmEmulatorType

            .VerifyExeFileName = blnVerifyExeFileName
            ' When the program name is not verified, both names are stored empty, which keeps
            ' the definition out of the shared-name counts.
            If blnVerifyExeFileName Then
                .ExeFileName = strExeFileName
                .AlternateExeFileName = strAlternateExeFileName
            Else
                .ExeFileName = String.Empty
                .AlternateExeFileName = String.Empty
            End If

            .VerifyDisplayClassName = blnVerifyDisplayClassName
            ' Class names are passed through the helper only when they are to be verified.
            ' Otherwise they are stored empty.
            If blnVerifyDisplayClassName Then
                objTargetHelper.NormalizeClassName(strDisplayClassName, .DisplayClassName)
            Else
                .DisplayClassName = ""
            End If
            ' The match type is stored even when verification is off.
            .DisplayClassNameMatchType = venmDisplayClassNameMatchType
            .DisplayWndIsAChildWindow = blnDisplayWndIsAChildWindow

            .VerifyContainerClassName = blnVerifyContainerClassName
            If blnVerifyContainerClassName Then
                objTargetHelper.NormalizeClassName(strContainerClassName, .ContainerClassName)
            Else
                .ContainerClassName = ""
            End If
            .ContainerClassNameMatchType = venmContainerClassNameMatchType

            .HllapiFileName = strHllapiFileName
            .UseRelativeHllapiFilePath = blnUseRelativeHllapiFilePath
            .HLLAPIFilePath = strHllapiFilePath

            .HllapiType = venmHllapiType
            .PComm4Default = blnPComm4Default
            .StartupFunction = blnStartupFunction
            .ColumnHorizontalAlignment = venmHorizontalAlignment

            .RowVerticalAlignment = venmVerticalAlignment
            .CoordinatesReturned = venmCoordinatesReturned
        End With

        ' Added after every property is set. An error above is resumed past, so the definition
        ' is still added.
        Add(objEmulDef)

        On Error Resume Next

        objEmulDef = Nothing
        objTargetHelper = Nothing

        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Clear the collection but before doing it, it is critical to dispose all child objects and release all memory to the OS.
    ''' blnDisposeChildObjects parameter provided for the callers convenience to conditionally dispose of the child objects
    ''' </summary>
    ''' <param name="blnDisposeChildObjects"></param>
    Public Shadows Sub ClearCollection(ByVal blnDisposeChildObjects As Boolean)
        'MANUAL ENTRY START
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod)
        End If

        ' Removing from the last position keeps the positions of the remaining items
        ' unchanged. Each removal disposes the item before dropping it.
        If blnDisposeChildObjects Then
            Do While MyBase.Count > 0
                RemoveByIndex(MyBase.Count)
            Loop
        End If

        ' When children are not disposed, the items are simply dropped here. After the loop
        ' this also empties anything the loop did not remove.
        MyBase.Clear()

        'On Error GoTo 0
        On Error Resume Next

        ' Diag may be unset, in which case tracing is skipped.
        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod)
        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Try to find all Emulator Definitions that match the target executable name regardless of active status or other properties
    ''' </summary>
    ''' <param name="strTargetExeName"></param>
    ''' <param name="objCandidateEmulDefs"></param>
    ''' <returns></returns>
    Public Function FindAllEmulDefsWithMatchingExeName(ByVal strTargetExeName As String,
                                                       ByRef objCandidateEmulDefs As List(Of CEmulatorDef)) As Boolean
        'MANUAL ENTRY START
        On Error GoTo ErrorHandler

        FindAllEmulDefsWithMatchingExeName = False

        ' The caller must supply the list. Passing Nothing returns False and allocates
        ' nothing.
        If objCandidateEmulDefs Is Nothing Then Exit Function

        ' Previous contents are discarded, so the list holds only this call's matches.
        objCandidateEmulDefs.Clear()

        For Each objEmulatorDef As CEmulatorDef In Me
            ' A definition matches on either its primary or its alternate name, ignoring case
            ' and surrounding spaces on both sides. Definitions whose hosts were disabled are
            ' included.
            If objEmulatorDef.ExeFileName.Trim.ToUpper = strTargetExeName.Trim.ToUpper OrElse
               objEmulatorDef.AlternateExeFileName.Trim.ToUpper = strTargetExeName.Trim.ToUpper Then
                objCandidateEmulDefs.Add(objEmulatorDef)
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "strTargetExeName(" & strTargetExeName & ") -> Match(" & objCandidateEmulDefs.Count & ") -> CEmulatorDef(" & objEmulatorDef.EmulatorName & ")")
            End If
        Next objEmulatorDef

        ' Returns True when at least one definition matched. The list follows collection
        ' position order.
        If objCandidateEmulDefs.Count > 0 Then FindAllEmulDefsWithMatchingExeName = True

        'On Error GoTo 0
        On Error Resume Next

        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Function

    ''' <summary>
    ''' Return the corresponding CEmulatorDef object for an emulator type
    ''' </summary>
    ''' <param name="venmEmulatorType"></param>
    ''' <returns>CEmulatorDef</returns>
    Public Function GetEmulatorDefFromEmulatorType(ByVal venmEmulatorType As genmEmulatorType) As CEmulatorDef
        'MANUAL ENTRY START
        On Error GoTo ErrorHandler

        GetEmulatorDefFromEmulatorType = Nothing

        For Each objEmulDef As CEmulatorDef In Me
            ' Returns the first definition in position order with this type, or Nothing when
            ' none has it.
            If objEmulDef.EmulatorType = venmEmulatorType Then
                GetEmulatorDefFromEmulatorType = objEmulDef
                Exit For
            End If
        Next objEmulDef

        'On Error GoTo 0
        On Error Resume Next

        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Function

    ''' <summary>
    ''' Return the corresponding CEmulatorDef.EmulatorName for an emulator type
    ''' </summary>
    ''' <param name="venmEmulatorType"></param>
    ''' <returns>String</returns>
    Public Function GetEmulatorNameFromEmulatorType(ByVal venmEmulatorType As genmEmulatorType) As String
        'MANUAL ENTRY START
        On Error GoTo ErrorHandler

        GetEmulatorNameFromEmulatorType = ""

        For Each objEmulator As CEmulatorDef In Me
            ' The first match by type wins. An empty string means no definition has this type.
            If objEmulator.EmulatorType = venmEmulatorType Then
                GetEmulatorNameFromEmulatorType = objEmulator.EmulatorName
                Exit For
            End If
        Next objEmulator

        'On Error GoTo 0
        On Error Resume Next

        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Function

    ''' <summary>
    ''' This routine loops through the emulator definitions collection and determines how many Emulator Definitions have the same
    ''' ExeFileName and updates each CEmulatorDef.NumEmulDefsWithSameExeFileName property with the total of all matching definitions.
    ''' When two or more Emulator definitions use the same ExeFileName then the emulator can not be definitely determined based on the
    ''' ExeFileName alone.  As a result, additional verifications will need to be performed to determine which of the two or more
    ''' candidates are the corrent one.
    ''' </summary>
    Private Sub DetermineNumOfEmulDefsWithSameExeFileName()
        'MANUAL ENTRY START
        Dim intMatchCount As Integer = 0
        Dim intMatchCountOnAlternateExeFileName As Integer = 0

        On Error GoTo ErrorHandler

        Dim lstDupEmulatorDefs As New List(Of CEmulatorDef)

        For Each objEmulatorDef As CEmulatorDef In Me
            'Check ExeFileName
            If objEmulatorDef.ExeFileName <> "" Then
                lstDupEmulatorDefs.Clear()
                intMatchCount = 0
                'Loop through the collection to find the number of emulator defs that have the same ExeFileName
                For Each objCompareEmulatorDef As CEmulatorDef In Me
                    ' The count includes the definition itself and ignores case and
                    ' surrounding spaces. With only the built-in entries loaded, the four
                    ' entries naming WdDspPag.Bin, one of them spelled WDDspPag.Bin, each get
                    ' 4. The three RumbaPage.exe entries each get 3.
                    If objCompareEmulatorDef.ExeFileName.Trim.ToUpper = objEmulatorDef.ExeFileName.Trim.ToUpper Then
                        intMatchCount += 1
                        lstDupEmulatorDefs.Add(objCompareEmulatorDef)
                    End If
                Next objCompareEmulatorDef

                For Each objCompareEmulatorDef As CEmulatorDef In lstDupEmulatorDefs
                    ' Every member of the group receives the same total. The group is
                    ' recomputed and rewritten each time the outer loop reaches one of its
                    ' members, with the same result.
                    objCompareEmulatorDef.NumEmulDefsWithSameExeFileName = intMatchCount
                Next objCompareEmulatorDef
            End If

            'Check Alternate ExeFileName
            If objEmulatorDef.AlternateExeFileName <> "" Then
                lstDupEmulatorDefs.Clear()
                intMatchCountOnAlternateExeFileName = 0
                'Loop through the collection to find the number of emulator defs that have the same AlternateExeFileName
                For Each objCompareEmulatorDef As CEmulatorDef In Me
                    If objCompareEmulatorDef.AlternateExeFileName.Trim.ToUpper = objEmulatorDef.AlternateExeFileName.Trim.ToUpper Then
                        intMatchCountOnAlternateExeFileName += 1
                        lstDupEmulatorDefs.Add(objCompareEmulatorDef)
                    End If
                Next objCompareEmulatorDef

                For Each objCompareEmulatorDef As CEmulatorDef In lstDupEmulatorDefs
                    objCompareEmulatorDef.NumEmulDefsWithSameAlternateExeFileName = intMatchCountOnAlternateExeFileName
                Next objCompareEmulatorDef
            End If
        Next objEmulatorDef

        'On Error GoTo 0
        On Error Resume Next

        'This object did not populate the collection with CEmulatorDef copies - it simply linked to existing ones
        'so there isn't need to destroy them as they will be destroyed naturally
        lstDupEmulatorDefs.Clear()

        lstDupEmulatorDefs = Nothing

        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Check for any custom emulator objects that have been created by either Valrelix (Mainframe and AS400 emulators for instance)
    ''' or by the developer.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCustomEmulatorObjects() As List(Of CEmulatorDef)
        Dim objEmulatorDefs As New List(Of CEmulatorDef)
        Dim objWin32Helper As CWin32Helper = New CWin32Helper
        Dim strErrFrom As String = String.Empty
        Dim strCustomEmulDefsPath As String = String.Empty

        'Search the default Emulators folder for all files

        On Error GoTo ErrorHandler

        strCustomEmulDefsPath = objWin32Helper.GetDefaultEmulatorsPath(strErrFrom)
        ' The helper reports failure through strErrFrom rather than by raising an error. In
        ' that case no folder is searched and an empty list is returned.
        If Not String.IsNullOrEmpty(strErrFrom) Then GoTo ExitFunctionWithError

        'Check each file
        For Each strFileName As String In System.IO.Directory.EnumerateFiles(strCustomEmulDefsPath)
            'Check whether the file is an EmulatorDef file (vs Navigator file or others)
            Dim strBuffer As String = objWin32Helper.GetPrivateProfileString("Header", "EmulatorDef", "False", strFileName)
            'Read the file
            If strBuffer = "True" Then
                'If it is then read and instantiate a new CEmulatorDef object
                Dim objEmulatorDef As New CEmulatorDef
                ' If reading raises an error, the handler resumes at the next statement, so
                ' the object is still added to the list.
                objEmulatorDef.ReadEmulatorDefFromTextFile(strFileName)
                'Add a new object to the collection
                objEmulatorDefs.Add(objEmulatorDef)
            End If
        Next

ExitFunctionWithError:
        'On Error GoTo 0
        On Error Resume Next

        ' The list is always returned and is empty when no matching file was read.
        GetCustomEmulatorObjects = objEmulatorDefs

        objWin32Helper = Nothing

        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Function

    ''' <summary>
    ''' Determine if there are any conflicting EmulatorDef objects that are simultaneously enabled based on the SupportedHost results.
    ''' An EmulatorDef is considered in conflict with another EmulatorDef is one or more of its associated SupportedHost objects has a SearchCriteria that matches any of the
    ''' other EmulatorDef's SupportedHost object.
    ''' </summary>
    Private Sub ResolveDefConflicts()
        'MANUAL ENTRY START

        On Error GoTo ErrorHandler

        'Determine if two CEmulatorDef objects of the same type exist
        Dim intEmulDef1 As Integer
        Dim intEmulDef2 As Integer
        Dim intHost2 As Integer
        Dim objEmulDef2 As CEmulatorDef

        Dim intConflictingHostIndex As Integer
        ' Each pair of definitions is compared once, the earlier position against every later
        ' one. Hosts are only disabled, never removed, so Count and positions stay fixed while
        ' the loops run.
        For intEmulDef1 = 1 To Me.Count
            For intEmulDef2 = intEmulDef1 + 1 To Me.Count
                objEmulDef2 = Me(intEmulDef2)

                For intHost2 = 1 To objEmulDef2.SupportedHosts.Count
                    ' ConflictsWith returns the position of the earlier definition's host that
                    ' clashes with host intHost2 of the later one, or 0 when nothing clashes.
                    intConflictingHostIndex = Me(intEmulDef1).ConflictsWith(objEmulDef2, intHost2)
                    If intConflictingHostIndex = 0 Then Continue For
                    ' LessRecent disables the clashing host of the earlier definition and
                    ' MoreRecent that of the later one. Nothing here re-enables a host, so a
                    ' host disabled by one pair stays disabled for the rest of the pass.
                    Select Case Me(intEmulDef1).CompareRecency(objEmulDef2)
                        Case CEmulatorDef.RecencyComparison.LessRecent
                            Me(intEmulDef1).SupportedHosts.Item(intConflictingHostIndex).Enabled = False
                        Case CEmulatorDef.RecencyComparison.MoreRecent
                            objEmulDef2.SupportedHosts.Item(intHost2).Enabled = False
                        ' When recency cannot be ranked the later position loses. Custom
                        ' definitions are added after the built-in ones, so in such a tie the
                        ' built-in definition keeps its host.
                        Case Else
                            'Disable the second one since we can't determine recency
                            objEmulDef2.SupportedHosts.Item(intHost2).Enabled = False
                    End Select
                Next intHost2
            Next intEmulDef2
        Next intEmulDef1

        'On Error GoTo 0
        On Error Resume Next

        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Sub

    ''' <summary>
    ''' Hard code the initial list of EmulatorDefs
    ''' </summary>
    Private Sub SetupEmulatorDefs()
        'MANUAL ENTRY START

        On Error GoTo ErrorHandler

        ' Entry order sets each definition's position. Position decides the first match in
        ' lookups by type and which host loses an unranked conflict.
        AddEmulatorDef("Aviva", genmEmulatorType.EMUL_AVIVA, True, "APP32D.EXE", String.Empty, True, "AfxFrameOrView80", genmClassNameMatchType.EXACT_MATCH, True, False, String.Empty, genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whllapi.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("BlueZone AS400", genmEmulatorType.EMUL_BLUEZONE_AS400, True, "bzad.exe", String.Empty, True, "Session Display", genmClassNameMatchType.EXACT_MATCH, True, True, "BlueZone AS/400 Display", genmClassNameMatchType.PARTIAL_TO_RIGHT, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, String.Empty, False, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("BlueZone Mainframe", genmEmulatorType.EMUL_BLUEZONE_MAINFRAME, True, "BZMD.exe", String.Empty, True, "Session Display", genmClassNameMatchType.EXACT_MATCH, True, True, "BlueZone Mainframe Display", genmClassNameMatchType.PARTIAL_TO_RIGHT, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, String.Empty, False, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("CAIL Tandem", genmEmulatorType.EMUL_CAIL, True, "CTTW32.exe", String.Empty, True, "T6530WCLASS", genmClassNameMatchType.EXACT_MATCH, True, True, "CTTWFRAME", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_Template_Entity_Support_Module, "THLLW3.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Esker TUN", genmEmulatorType.EMUL_ESKER_TUN, True, "EskCntr.exe", String.Empty, True, "AfxWnd42", genmClassNameMatchType.EXACT_MATCH, True, True, "Afx", genmClassNameMatchType.PARTIAL_TO_RIGHT, genmHllapiType.EHLLAPI_HLLAPI, "whll32.dll", True, "*\emul", False, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("EXTRA! X-treme", genmEmulatorType.EMUL_EXTRA, True, "EXTRA.exe", String.Empty, True, "Afx:400000:202b:10011:6:0", genmClassNameMatchType.EXACT_MATCH, True, True, "AfxMDIFrame42", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, String.Empty, False, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        'NOTE: HostExplorer actually uses the compatible HLLAPI DLL called "Whllap32.dll" from NetSol Technologies Inc (derived from 5th Generation Inc.).  
        'Alternately, you can also use the commercial "WHLL32.DLL" from this site: http://www.kasavasystems.com/KSHLL.shtml
        AddEmulatorDef("HostExplorer", genmEmulatorType.EMUL_HOSTEXPLORER, True, "hostex32.exe", String.Empty, True, "HEDR", genmClassNameMatchType.EXACT_MATCH, True, True, "HETM", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whllap32.dll", True, String.Empty, False, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        'Prior to Version 6, the IBM HLLAPI DLL was called PCSHLL.dll (Pre V5R1) or PCSHWS DLL (V5R1 and up).  Starting with Version 6 the file was renamed to PCSHLL32.dll
        AddEmulatorDef("IBM iAccess", genmEmulatorType.EMUL_IBM_ACCESS, True, "pcsws.exe", String.Empty, True, "PCSWS:Pres:00400000", genmClassNameMatchType.EXACT_MATCH, True, True, "PCSWS:Main:00400000", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_PCSHLL32, "pcshll32.dll", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' The container class is not verified, so its match type is NOT_AVAILABLE and the
        ' display window is not treated as a child window.
        AddEmulatorDef("IBM iAccess (ACS)", genmEmulatorType.EMUL_IBM_ACCESS_ACS, True, "acslaunch_win-32.exe", String.Empty, True, "SunAwtFrame", genmClassNameMatchType.EXACT_MATCH, False, False, String.Empty, genmClassNameMatchType.NOT_AVAILABLE, genmHllapiType.EHLLAPI_PCSHLL32, "PCSHLL32.dll", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_MIDDLE_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' This entry shares its program name and display class with the entry two above and
        ' differs only in the container class, so the program name alone cannot tell them
        ' apart.
        AddEmulatorDef("INFOConnect", genmEmulatorType.EMUL_INFOCONNECT, True, "EXTRA.exe", String.Empty, True, "Afx:400000:202b:10011:6:0", genmClassNameMatchType.EXACT_MATCH, True, True, "SDIMainFrame", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, "*", False, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Passport", genmEmulatorType.EMUL_PASSPORT, True, "Passport.exe", String.Empty, True, "AfxFrameOrView90s", genmClassNameMatchType.EXACT_MATCH, True, True, "PassportMainFrame", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "PassHll.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_MIDDLE_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("QWS3270 PLUS", genmEmulatorType.EMUL_QWS3270PLUS, True, "QWS3270p.exe", String.Empty, True, "ChildClass", genmClassNameMatchType.EXACT_MATCH, True, True, "QWS3270X", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whllapi.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Reflection Workspace", genmEmulatorType.EMUL_REFLECTION_WORKSPACE, True, "Attachmate.Emulation.Frame.exe", "R1win.exe", True, "AfxOleControl100s", genmClassNameMatchType.EXACT_MATCH, True, True, "WindowsForms10.Window.8.app.0.141b42a_r13_ad1", genmClassNameMatchType.PARTIAL_TO_RIGHT, genmHllapiType.EHLLAPI_Template_Entity_Support_Module, "Thllw3.dll", True, "Act6530x", False, True, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' Same display name and program name as the entry above. Only the type, alternate name
        ' and class names separate them.
        AddEmulatorDef("Reflection Workspace", genmEmulatorType.EMUL_REFLECTION_8, True, "Attachmate.Emulation.Frame.exe", "R8win.exe", True, "REFLECTION_EIGHT_DISPLAY", genmClassNameMatchType.EXACT_MATCH, True, True, "REFLECTION_EIGHT", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Rumba 2000 AS400", genmEmulatorType.EMUL_RUMBA_AS400, True, "WdDspPag.Bin", String.Empty, True, "AfxWnd40", genmClassNameMatchType.EXACT_MATCH, True, True, "WdEngineWindow", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Rumba 3270", genmEmulatorType.EMUL_RUMBA_3270, True, "WDDspPag.Bin", String.Empty, True, "AfxOleControl42", genmClassNameMatchType.EXACT_MATCH, True, True, "WdEngineWindow", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        AddEmulatorDef("Rumba 5250", genmEmulatorType.EMUL_RUMBA_5250, True, "WdDspPag.Bin", String.Empty, True, "AfxWnd42", genmClassNameMatchType.EXACT_MATCH, True, True, "AfxOleControl42", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' Uses zero-based coordinates, unlike most entries, and matches the display class
        ' partially.
        AddEmulatorDef("Rumba Desktop 3270", genmEmulatorType.EMUL_RUMBA_DESKTOP_3270_PATH, True, "RumbaPage.exe", String.Empty, True, "AfxOleControl", genmClassNameMatchType.PARTIAL_TO_RIGHT, True, True, "WdEngineWindow", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ZERO_BASED)

        AddEmulatorDef("Rumba Desktop 5250", genmEmulatorType.EMUL_RUMBA_DESKTOP_5250_PATH, True, "RumbaPage.exe", String.Empty, True, "AfxWnd", genmClassNameMatchType.PARTIAL_TO_RIGHT, True, True, "AfxOleControl", genmClassNameMatchType.PARTIAL_TO_RIGHT, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ZERO_BASED)

        'FYI - Dictionary search source directory for Rumba Unix.  C:\Program Files (x86)\NetManage\RUMBA\System
        AddEmulatorDef("Rumba Unix", genmEmulatorType.EMUL_RUMBA_UNIX, True, "WdDspPag.Bin", String.Empty, True, "RmbTTY", genmClassNameMatchType.EXACT_MATCH, True, True, "Container", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", False, "C:\Program Files (x86)\NetManage\RUMBA\System", True, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)
        ' Differs from the entry before it in type, program name, HLLAPI path handling and
        ' coordinate base. The earlier entry sets an absolute HLLAPI path with relative paths
        ' off.
        AddEmulatorDef("Rumba Unix", genmEmulatorType.EMUL_RUMBA_UNIX_PATH, True, "RumbaPage.exe", String.Empty, True, "RmbTTY", genmClassNameMatchType.EXACT_MATCH, True, True, "Container", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_EHLLAPI, "ehlapi32.DLL", True, String.Empty, True, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ZERO_BASED)

        AddEmulatorDef("TinyTERM Plus", genmEmulatorType.EMUL_TINYTERM_PLUS, True, "tt.exe", String.Empty, True, "AfxOleControl90", genmClassNameMatchType.PARTIAL_TO_RIGHT, True, True, "cenFrame", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "whlapi32.dll", True, String.Empty, False, True, genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED, genmRowVerticalAlignment.ROW_TOP_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ZERO_BASED)

        AddEmulatorDef("TN3270 Plus", genmEmulatorType.EMUL_TN3270Plus, True, "TN3270.exe", String.Empty, True, "AfxFrameOrView80su", genmClassNameMatchType.EXACT_MATCH, True, True, "SysTabControl32", genmClassNameMatchType.EXACT_MATCH, genmHllapiType.EHLLAPI_HLLAPI, "WHLLAPI.DLL", True, String.Empty, False, False, genmColumnHorizontalAlignment.COLUMN_RIGHT_ALIGNED, genmRowVerticalAlignment.ROW_MIDDLE_ALIGNED, genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' Each AddEmulatorDef traps its own errors, so a failing entry does not stop the ones
        ' after it.
        Exit Sub

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next

        'MANUAL ENTRY END
    End Sub

#End Region

End Class
