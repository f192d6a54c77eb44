' A keyed collection of CVariable objects built on CGeneric_Collection, where each lookup, add and
' remove goes through a key made from the variable name by the Win32 helper, so two names that
' give the same key count as one variable. Adding, setting, clearing, renaming and deleting raise
' VariableChange and usually HighlightVariableEvent, and mark the shared CDirty and, for
' structural changes, CPublish objects. Dirty, Publish and LanguageEngine are expected to be
' assigned from outside before use, because several members use Dirty and Publish without a null
' check. After loading, RebuildVariable rejoins text values split over suffixed variables, and
' TriggerLoadComplete tells listeners that loading has ended.
Option Strict On
Option Explicit On

Imports FOXCollection
Imports FOXCore.FOXEnum.genmVariableDataType
Imports FOXCore.FOXEnum.genmTraceLineColor
Imports FOXCore.FOXEnum.genmCollectionKeyType
Imports FOXCore.FOXEnum.genmLanguage
Imports FOXCore.FOXDiag.modDiag
Public Class CVariables
    Inherits CGeneric_Collection

#Region "Events"
    ''' <summary>
    ''' Raised after adds, value sets, renames and deletes. ClearVariable raises it only when the
    ''' value really changed, and DeleteVariable and DeleteAllVariables raise it only when asked to.
    ''' </summary>
    Public Event VariableChange()
    Public Event VariableFinishedLoading()
    ''' <summary>
    ''' Carries the name as the caller passed it, not the generated key.
    ''' </summary>
    Public Event HighlightVariableEvent(strVariableName As String)
#End Region

#Region "Declarations"

    ''' <summary>
    ''' Shared change tracker; every successful add, set, clear, rename or delete sets its Dirty
    ''' flag.
    ''' </summary>
    Private mobjDirty As CDirty
    ''' <summary>
    ''' Created in the constructor; its GenerateKey turns a name into the key used for every keyed
    ''' lookup, add and remove.
    ''' </summary>
    Private mobjFTWin32 As FOXWin32.CWin32Helper
    Private mobjDiag As FOXDiag.CDiag
    Private mobjLanguage As FOXLanguage.CLanguage
    ''' <summary>
    ''' RequiresPublishing is set on adds, deletes, renames and data type or culture changes, but
    ''' not on plain value or note edits.
    ''' </summary>
    Private mobjPublish As CPublish

#End Region
#Region "Properties"

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return MyBase.Count
        End Get
    End Property
    Public Property Diag As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(Value As FOXDiag.CDiag)
            mobjDiag = Value
        End Set
    End Property
    Public Property Dirty() As CDirty
        Get
            Return mobjDirty
        End Get
        Set(value As CDirty)
            mobjDirty = value
        End Set
    End Property
    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(Value As CPublish)
            mobjPublish = Value
        End Set
    End Property
    ''' <summary>
    ''' Positional lookup that returns Nothing for a position that does not exist instead of
    ''' raising. RebuildVariable walks positions 1 to Count.
    ''' </summary>
    Default Public ReadOnly Property Item(intPositionIndex As Integer) As CVariable
        Get
            If MyBase.ItemExists(intPositionIndex) Then
                Item = CType(MyBase.ItemByIndex(intPositionIndex), CVariable)
            Else
                Item = Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property Variable(intPositionIndex As Integer) As CVariable
        Get
            If MyBase.ItemExists(intPositionIndex) Then
                Variable = CType(MyBase.ItemByIndex(intPositionIndex), CVariable)
            Else
                Variable = Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The setter pushes the engine onto every variable already held. Variables added later receive
    ''' it in AddVariableByName, or in AddVariableByObject when they have none.
    ''' </summary>
    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(value As FOXLanguage.CLanguage)
            mobjLanguage = value
            Dim objVariable As CVariable
            'Make sure that each variable object in the collection has its language object instance set
            For Each objVariable In Me
                objVariable.LanguageEngine = value
            Next objVariable
        End Set
    End Property
    ''' <summary>
    ''' The name is turned into a key both for the existence check and for the fetch, so an unknown
    ''' name gives Nothing.
    ''' </summary>
    Public ReadOnly Property Variable(strVariableName As String) As CVariable
        Get
            If MyBase.ItemExists(mobjFTWin32.GenerateKey(strVariableName)) Then
                Variable = CType(MyBase.ItemByKey(mobjFTWin32.GenerateKey(strVariableName)), CVariable)
            Else
                Variable = Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property VariableByName(strVariableName As String) As CVariable
        Get
            VariableByName = Variable(strVariableName)
        End Get
    End Property
    ''' <summary>
    ''' VariableExists starts as False, so an error while generating the key or checking it leaves
    ''' the answer False after the error is printed.
    ''' </summary>
    Public ReadOnly Property VariableExists(strVariableName As String) As Boolean
        Get
            'Checks if a given variable name is already in use by another entry
            On Error GoTo ErrorTrap
            Dim strKey As String = String.Empty
            VariableExists = False
            strKey = mobjFTWin32.GenerateKey(strVariableName)
            VariableExists = MyBase.ItemExists(strKey)
ExitProc:
            On Error Resume Next
            strKey = Nothing
            Exit Property
ErrorTrap:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            GoTo ExitProc
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Any exception is swallowed, so mobjFTWin32 stays Nothing and the keyed members then end in
    ''' their error handlers.
    ''' </summary>
    Public Sub New()
        'Create instance of helper class
        Try

            mobjFTWin32 = New FOXWin32.CWin32Helper()

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Accepts only objects whose exact type is CVariable, so a subclass is refused too. The thrown
    ''' exception is caught by the handler below, printed and resumed past, so nothing is added and
    ''' the caller sees no exception.
    ''' </summary>
    Public Overrides Sub Add(objObject As Object)
        On Error GoTo ErrorTrap

        If objObject.GetType Is GetType(CVariable) Then
            AddVariableByObject(CType(objObject, CVariable))
        Else
            Throw New InvalidCastException("Cannot add a non variable object to a CVariables collection.")
        End If
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns False and changes nothing when the name's key already exists. Otherwise it builds a
    ''' new CVariable, adds it under the generated key and raises both events.
    ''' </summary>
    Public Function AddVariableByName(strVariableName As String,
                                      venmVariableDataType As FOXEnum.genmVariableDataType,
                                      venmCulture As FOXEnum.genmLanguage,
    Optional varValue As Object = "",
    Optional strNotes As String = "",
    Optional blnSetDirtyFlag As Boolean = True
                                    ) As Boolean
        'Adds a variable by name only
        On Error GoTo ErrorTrap
        Dim objVariable As CVariable = Nothing

        AddVariableByName = False
        'see if a key already exists
        If VariableExists(strVariableName) Then
            'Cancel anything since we cannot add something that already exists
        Else
            'Create a new variable instance
            objVariable = New CVariable()
            'Transfer properties over
            With objVariable
                'Language engine
                .LanguageEngine = mobjLanguage
                'Variable name
                .Name = strVariableName
                'Value
                .DataType = venmVariableDataType
                ' DataType and Culture are assigned before SetValue, so the value is set on a
                ' variable that already has its final type and culture.
                .Culture = venmCulture
                .SetValue(varValue, blnSetDirtyFlag)
                'Notes
                .Notes = strNotes
            End With
            'Add to collection
            Me.AddAlpha(objVariable, mobjFTWin32.GenerateKey(strVariableName))
            'Trigger any events telling anyone who cares
            RaiseEvent VariableChange()
            'Highlight this entry in the devenv grid
            RaiseEvent HighlightVariableEvent(strVariableName)
            ' The result is set before the flags, so it stays True even if updating them fails
            ' after the variable was added.
            AddVariableByName = True
            If mobjDirty IsNot Nothing Then
                mobjDirty.Dirty = True
            End If
            If mobjPublish IsNot Nothing Then
                mobjPublish.RequiresPublishing = True
            End If
        End If
ExitProc:
        On Error Resume Next
        objVariable = Nothing
        Exit Function
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        GoTo ExitProc
    End Function
    ''' <summary>
    ''' A duplicate name returns False and leaves the passed object out. With blnRaiseEvents False,
    ''' both events are suppressed, but Dirty and RequiresPublishing are still set.
    ''' </summary>
    Public Function AddVariableByObject(objVariable As CVariable, Optional blnRaiseEvents As Boolean = True) As Boolean
        'Adds a variable object to the collection
        On Error GoTo ErrorTrap

        AddVariableByObject = False
        With objVariable
            If Me.VariableExists(.Name) Then
                'Key already exists-do NOT add
                Exit Function
            End If
        End With
        'Make sure a language engine object has been assigned before adding
        If objVariable.LanguageEngine Is Nothing Then
            objVariable.LanguageEngine = mobjLanguage
        End If
        'Add to the collection
        AddAlpha(objVariable, mobjFTWin32.GenerateKey(objVariable.Name))
        'Inform others that something changed
        If blnRaiseEvents Then
            RaiseEvent VariableChange()
            'Highlight this entry in the devenv grid
            RaiseEvent HighlightVariableEvent(objVariable.Name)
        End If
        AddVariableByObject = True
        ' Dirty and Publish are used here without a null check. An error is printed and resumed
        ' past, and the result is already True.
        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True
ExitProc:
        Exit Function
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Only empties the base collection: no events, Dirty or publishing flag, unlike
    ''' DeleteAllVariables.
    ''' </summary>
    Public Overrides Sub Clear()
        On Error GoTo ErrorTrap

        MyBase.Clear()
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    Public Sub ClearAllVariableValues()
        'Clears the values of all variables in the collection
        On Error GoTo ErrorTrap
        Dim objVariable As CVariable
        ' Goes through ClearVariable by name, so each variable whose value changes raises its own
        ' pair of events, and Dirty is set once per variable.
        For Each objVariable In Me
            '_dump the value'
            Me.ClearVariable(objVariable.Name)
        Next
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Unknown names are ignored.
    ''' </summary>
    Public Sub ClearVariable(strVariableName As String)
        'Clears the value of a variable with a given name
        Dim objVariable As CVariable = Nothing
        Dim objTempValue As Object = Nothing
        On Error GoTo ErrorTrap

        If Me.VariableExists(strVariableName) Then
            objVariable = Me.Variable(mobjFTWin32.GenerateKey(strVariableName))
            With objVariable
                'Keep original value
                objTempValue = .Value()
                'Clear the value
                .ClearVariable()
                'if there is a differnce raise an event'
                If .IsDifferentValue(objTempValue) Then
                    'Trigger any events telling anyone who cares
                    RaiseEvent VariableChange()
                    'Highlight this entry in the devenv grid
                    RaiseEvent HighlightVariableEvent(strVariableName)
                End If
            End With
            mobjDirty.Dirty = True
        End If
ExitProc:
        On Error Resume Next
        objVariable = Nothing
        objTempValue = Nothing
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub
    ''' <summary>
    ''' Deletes all variables from the collection
    ''' </summary>
    Public Sub DeleteAllVariables(blnRaiseEvents As Boolean)
        ' Unlike Clear, this always sets Dirty and RequiresPublishing, and raises VariableChange
        ' only when blnRaiseEvents is True.
        On Error GoTo ErrorTrap

        MyBase.Clear()
        If blnRaiseEvents = True Then RaiseEvent VariableChange()
        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Removes by the generated key. This handler has no Resume, so an error at any step is printed
    ''' and ends the method, skipping the steps after it.
    ''' </summary>
    Public Sub DeleteVariable(strVariableName As String, Optional blnRaiseEvents As Boolean = True)
        'Removes a variable object with a given name
        On Error GoTo ErrorTrap

        MyBase.Remove(mobjFTWin32.GenerateKey(strVariableName))
        If blnRaiseEvents Then RaiseEvent VariableChange()
        ' The lock flag and the resulting RequiresPublishing value are written to the log on
        ' either side of the assignment.
        MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod, "Lock Requires Publishing -> " & mobjPublish.LockRequiresPublishingFlag.ToString)
        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True
        MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod, "Requires Publishing -> " & mobjPublish.RequiresPublishing.ToString)
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
    End Sub
    ''' <summary>
    ''' Highlights a variable in the row grid of the devenv environment
    ''' </summary>
    Public Sub HighlightVariable(strVariableName As String)
        On Error GoTo ErrorTrap

        RaiseEvent HighlightVariableEvent(strVariableName)
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Each text variable gets its value rebuilt from itself and any name_2, name_3 parts. For
    ''' example, Body of 300 characters, Body_2 of 300 and Body_3 of 40 leave Body with 640
    ''' characters, and Body_2 and Body_3 are listed for removal.
    ''' </summary>
    Public Sub RebuildVariable()
        'Rejoins long text variables that were split across several variables
        Dim objVariable As CVariable
        Dim colVariablesToRemove As CVariables = Nothing
        Dim intPositionIndex As Integer
        On Error GoTo ErrorTrap

        colVariablesToRemove = New CVariables()
        ' Count is read once when the loop starts. Parts are only collected here, so positions
        ' stay stable while the loop walks them.
        For intPositionIndex = 1 To Me.Count
            objVariable = CType(MyBase.ItemByIndex(intPositionIndex), CVariable)
            If objVariable.DataType = genmVariableDataType.enmText Then
                objVariable.SetValue(RebuildVariableValue(objVariable.Name, colVariablesToRemove), True)
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "After call to RebuildVariableValue() " & objVariable.Name & " has [" & CType(Len(objVariable.Value()), String) & "] characters.")
                    End If
                End If
            End If
        Next intPositionIndex
        'Remove the varables used to build long string
        For intPositionIndex = 1 To colVariablesToRemove.Count
            ' Parts are removed only after the scan has finished, each by the key of its name.
            objVariable = CType(colVariablesToRemove.ItemByIndex(intPositionIndex), CVariable)
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Removing variable (" & objVariable.Name & ") from the collection.")
            End If
            MyBase.Remove(mobjFTWin32.GenerateKey(objVariable.Name))
        Next intPositionIndex
ExitProc:
        On Error Resume Next
        objVariable = Nothing
        colVariablesToRemove = Nothing
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), " -> Error " & CType(Err.Number, String) & ": '" & Err.Description & "'", 1, 0, True)
        End If
        Resume Next
    End Sub
    ''' <summary>
    ''' Recursive: index 1 reads the bare name, and index n reads name_n. A part longer than 254
    ''' characters means another part follows, and one of 254 or fewer ends the chain. For example,
    ''' Body of 300 characters and Body_2 of 254 give 554 characters and stop there. A part that
    ''' does not exist gives Nothing, which adds nothing to the join.
    ''' </summary>
    Private Function RebuildVariableValue(strVariableName As String, objVariablesToRemove As CVariables, Optional intIndex As Integer = 1) As String
        On Error GoTo ErrorTrap

        RebuildVariableValue = Nothing
        ' Without a removal list, nothing is rebuilt and Nothing is returned.
        If objVariablesToRemove Is Nothing Then Exit Function
        Dim strVariableNameActual As String
        If intIndex > 1 Then
            strVariableNameActual = strVariableName & "_" & CType(intIndex, String)
        Else
            strVariableNameActual = strVariableName
        End If
        If VariableExists(strVariableNameActual) Then
            Dim strCurrentValue As String = CType(RetrieveVariableValue(strVariableNameActual), String)
            If Len(strCurrentValue) > 254 Then
                RebuildVariableValue = strCurrentValue & RebuildVariableValue(strVariableName, objVariablesToRemove, intIndex + 1)
            Else
                RebuildVariableValue = strCurrentValue
            End If
            ' Only parts from index 2 onward are queued for removal, so the base variable keeps
            ' the joined value.
            If intIndex > 1 Then objVariablesToRemove.Add(VariableByName(strVariableNameActual))
        End If
ExitProc:
        On Error Resume Next
        Exit Function
ErrorTrap:
        ' The error number and text are copied first, so the trace and the print both report the
        ' original error.
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns Nothing for an unknown name. blnResult tells a missing variable apart from one whose
    ''' value is Nothing.
    ''' </summary>
    Public Function RetrieveVariableValue(
    strVariableName As String,
    Optional ByRef blnResult As Boolean = False
    ) As Object
        On Error GoTo ErrorTrap

        RetrieveVariableValue = Nothing
        blnResult = False
        If Me.VariableExists(strVariableName) Then
            Dim objVariable As CVariable = Me.Variable(mobjFTWin32.GenerateKey(strVariableName))
            RetrieveVariableValue = objVariable.Value()
            blnResult = True
        End If
ExitProc:
        On Error Resume Next
        Exit Function
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        GoTo ExitProc
    End Function
    ''' <summary>
    ''' Returns False for an unknown name. When the variable exists, both events fire and Dirty is
    ''' set even if the new value equals the old one, and RequiresPublishing is not touched.
    ''' </summary>
    Public Function SetVariableValue(strVariableName As String, objValue As Object, Optional blnSetDirtyFlag As Boolean = True) As Boolean
        'Sets the value of a variable with a given name
        Dim objVariable As CVariable
        On Error GoTo ErrorTrap

        SetVariableValue = False
        If Me.VariableExists(strVariableName) Then
            objVariable = Me.Variable(strVariableName)
            With objVariable
                .SetValue(objValue, blnSetDirtyFlag)
                RaiseEvent VariableChange()
                RaiseEvent HighlightVariableEvent(strVariableName)
            End With
            mobjDirty.Dirty = True
            SetVariableValue = True
        End If
ExitProc:
        On Error Resume Next
        objVariable = Nothing
        Exit Function
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
    Public Function ToList() As List(Of CVariable)
        'Gets all of the values from the collection and returns them as a list
        On Error GoTo ErrorTrap

        ' On an error, Resume Next reaches Exit Function without a Return, so the caller gets
        ' Nothing instead of a list.
        Return CType(BaseGetAllValues(GetType(CVariable)), CVariable()).ToList
ExitProc:
        On Error Resume Next
        Exit Function
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
    Public Sub TriggerLoadComplete()
        'Tell anyone who cares that load is complete
        On Error GoTo ErrorTrap

        ' The only place VariableFinishedLoading is raised, so listeners depend on the caller to
        ' invoke this.
        RaiseEvent VariableFinishedLoading()
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Replaces a variable's name, type, value, notes and culture. When nothing differs, it returns
    ''' without raising events or setting flags.
    ''' </summary>
    Public Sub UpdateVariable(strOrigVariableName As String, strNewVariableName As String, venmVariableDataType As FOXEnum.genmVariableDataType, varValue As Object, strNotes As String, venmCulture As FOXEnum.genmLanguage, Optional blnSetDirtyFlag As Boolean = True)
        Dim objVariable As CVariable
        'Does not use variable name as that could have changed
        Dim blnChangeRequiresPublishing As Boolean = False
        On Error GoTo ErrorTrap

        If Me.VariableExists(strOrigVariableName) Then
            objVariable = Me.Variable(strOrigVariableName)
            With objVariable
                ' The name is compared as an exact string here and below, so a change of case
                ' alone takes the rename path.
                If .Name = strNewVariableName Then
                    If .DataType = venmVariableDataType Then
                        If .Notes = strNotes Then
                            If .Culture = venmCulture Then
                                If Not .IsDifferentValue(varValue) Then
                                    GoTo ExitProc
                                End If
                            End If
                        End If
                    End If
                End If
            End With

            If strNewVariableName = strOrigVariableName Then
                With objVariable
                    ' With the name unchanged, only a data type or culture change requires
                    ' publishing. Value and note edits only set Dirty.
                    If .DataType <> venmVariableDataType OrElse .Culture <> venmCulture Then
                        blnChangeRequiresPublishing = True
                    End If
                End With
                'Just update
                With objVariable
                    .Name = strNewVariableName
                    .DataType = venmVariableDataType
                    .Notes = strNotes
                    .Culture = venmCulture
                    .SetValue(varValue, blnSetDirtyFlag)
                End With
            Else
                'The name has changed so need to remove and then re-add
                ' A name that another variable holds is refused, and this variable is kept as it
                ' was.
                If Me.Variable(strNewVariableName) IsNot Nothing AndAlso Me.Variable(strNewVariableName) IsNot objVariable Then GoTo ExitProc
                blnChangeRequiresPublishing = True
                ' A rename replaces the object: the old CVariable is removed and a new one is
                ' built, so references held elsewhere keep the old object. Both calls raise their
                ' own events before the pair below.
                Me.DeleteVariable(strOrigVariableName)
                Me.AddVariableByName(strNewVariableName, venmVariableDataType, venmCulture, varValue, strNotes)
            End If
            ' Both events are raised under the new name.
            RaiseEvent VariableChange()
            RaiseEvent HighlightVariableEvent(strNewVariableName)
            mobjDirty.Dirty = True
            If blnChangeRequiresPublishing Then
                mobjPublish.RequiresPublishing = True
            End If
        End If
ExitProc:
        On Error Resume Next
        objVariable = Nothing
        Exit Sub
ErrorTrap:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
End Class
