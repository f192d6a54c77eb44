Option Explicit On
Option Infer Off
Option Strict On

Imports FOXClientLicense
Imports FOXCollection
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXWin32


''' <summary>
''' Holds the CLinkedProject objects of one project, each keyed by mobjFTWin32.GenerateKey of its
''' name. It pushes its language engine, edition and session settings down to every child, and flags
''' the owning project as dirty and needing publishing after adds and deletes.
''' </summary>
Public Class CLinkedProjects : Inherits CGeneric_Collection : Implements IDisposable

    Private mobjDirty As CDirty
    Private mobjFTWin32 As CWin32Helper
    Private mobjDiag As CDiag
    Private mobjLanguage As FOXLanguage.CLanguage
    Private mobjSessionSettings As CSessionSettings
    Private mobjEdition As CEdition
    Private mobjPublish As FOXCore.CPublish

    Public Event LinkedProjectAdded()
    Public Event LinkedProjectDeleted()

    Private mblnDisposedValue As Boolean = False   ' To detect redundant calls

    ''' <summary>
    ''' Every keyed operation (add, exists, delete, lookup by name) goes through mobjFTWin32. A
    ''' failure here is swallowed, so the helper must exist before any of them is called.
    ''' </summary>
    Public Sub New()
        Try
            mobjFTWin32 = New CWin32Helper
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Runs its cleanup only once. Each failing step is logged and skipped by Resume Next so the
    ''' remaining steps still run.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal blnDisposing As Boolean)
        On Error GoTo Err_Handler

        If Not Me.mblnDisposedValue Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod)
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If

            ' Children are disposed while mobjDiag is still set, so their errors can be traced.
            ' RemoveByIndex works by position and does not need mobjFTWin32, which is disposed
            ' after this.
            ClearCollection(True)

            If mobjFTWin32 IsNot Nothing Then
                mobjFTWin32.Dispose()
                mobjFTWin32 = Nothing
            End If

            mobjDirty = Nothing
            mobjLanguage = Nothing
            mobjSessionSettings = Nothing
            mobjPublish = Nothing

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod)
                End If
            End If
            ' Cleared only after the exit trace, so that trace still has a diag object to write
            ' to.
            mobjDiag = Nothing

        End If
        mblnDisposedValue = True

        ' Exit_Handler:
        On Error Resume Next

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)
            End If
        End If

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Next

    End Sub


    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Adds an object to the end of the collection.
    ''' </summary>
    ''' <param name="objObject">The object to be added to the collection.</param>
    ''' <remarks>Only CLinkedProject objects can be added.</remarks>
    Public Overrides Sub Add(ByVal objObject As Object)
        On Error GoTo Err_Handler

        ' Exact type match, so an object of a class derived from CLinkedProject is rejected too.
        If objObject.GetType Is GetType(CLinkedProject) Then
            AddLinkedProjectByObject(DirectCast(objObject, CLinkedProject))
        Else
            ' Caught by this method's own handler, so the caller never receives it. It is only
            ' logged.
            Throw New InvalidCastException("Cannot add a non LinkedProject object to a CLinkedProjects collection.")
        End If

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Next

    End Sub


    ''' <summary>
    ''' Returns False without adding when the name already exists. Unlike AddLinkedProjectByObject,
    ''' it raises no LinkedProjectAdded event. On success it always sets the dirty and publishing
    ''' flags.
    ''' </summary>
    Public Function AddLinkedProjectByName(strName As String, strPath As String, objImportInfo As Dictionary(Of genmViewCenterView,
            Tuple(Of List(Of Object), List(Of Boolean))), Optional strNotes As String = "", Optional blnSetDirtyFlag As Boolean = True) As Boolean
        On Error GoTo Err_Handler

        Dim objLinkedProject As CLinkedProject

        AddLinkedProjectByName = False

        If LinkedProjectExists(strName) Then
            'don't add this LinkedProject because it already exists.
            'this should be covered by UI, but put here for safety.
        Else
            objLinkedProject = New CLinkedProject

            With objLinkedProject
                .LanguageEngine = mobjLanguage
                .Name = strName
                .Path = strPath
                .ImportInfo = objImportInfo
                .Notes = strNotes
                .SessionSettings = mobjSessionSettings
                .Edition = mobjEdition
            End With

            ' The key comes from the name. LinkedProjectExists, DeleteLinkedProject and the string
            ' indexer rebuild it the same way, so renaming a child does not move it to a new key.
            AddAlpha(objLinkedProject, mobjFTWin32.GenerateKey(strName))
            AddLinkedProjectByName = True

            If mobjDirty IsNot Nothing Then
                mobjDirty.Dirty = True
            End If

            If mobjPublish IsNot Nothing Then
                mobjPublish.RequiresPublishing = True
            End If
        End If

Exit_Handler:
        On Error Resume Next
        objLinkedProject = Nothing

        Exit Function

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        ' Any error before the assignment above leaves the result False.
        Resume Exit_Handler

    End Function

    ''' <summary>
    ''' Factory method to add a linked project object to the collection.
    ''' </summary>
    ''' <param name="objLinkedProject">The linked project object to add.</param>
    ''' <param name="blnRaiseEvents">Should method raise events from this code?</param>
    ''' <returns>
    ''' True if the object was added.
    ''' </returns>
    Public Function AddLinkedProjectByObject(ByVal objLinkedProject As CLinkedProject,
            Optional ByVal blnRaiseEvents As Boolean = True) As Boolean
        On Error GoTo Err_Handler

        AddLinkedProjectByObject = False

        Dim LinkedProject As CLinkedProject = Nothing

        LinkedProject = objLinkedProject
        ' A duplicate name returns False with no event, dirty flag or publishing flag.
        If LinkedProjectExists(LinkedProject.Name) Then
            'don't add this load list item because it already exists.
            'this should be covered by UI, but put here for safety.
            Exit Function

        Else
            ' A language engine already set on the incoming object is kept. Session settings and
            ' edition are always replaced by the collection's own.
            If LinkedProject.LanguageEngine Is Nothing Then
                LinkedProject.LanguageEngine = Me.mobjLanguage
            End If

            LinkedProject.SessionSettings = mobjSessionSettings
            LinkedProject.Edition = mobjEdition

            AddAlpha(objLinkedProject, mobjFTWin32.GenerateKey(LinkedProject.Name))

        End If

        'release temporary object
        LinkedProject = Nothing

        'NOTE:  Raise the event as part of the Add method, regardless
        'of whether we are a factory or not.

        If blnRaiseEvents Then
            ' Raised before the dirty and publishing flags are set, so handlers still see the old
            ' flag values.
            RaiseEvent LinkedProjectAdded()
        End If

        AddLinkedProjectByObject = True

        If mobjDirty IsNot Nothing Then
            mobjDirty.Dirty = True
        End If

        If mobjPublish IsNot Nothing Then
            mobjPublish.RequiresPublishing = True
        End If

Exit_Handler:
        Exit Function

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        ' A logged error ends the add, so no event or flag follows it and the result stays
        ' False.
        Resume Exit_Handler

    End Function

    ''' <summary>
    ''' Clears the collection object.
    ''' </summary>
    Public Overrides Sub Clear()
        ' Drops the items without disposing them, raising an event or setting the dirty flag. Use
        ' ClearCollection(True) when the children should be disposed.
        On Error GoTo Err_Handler

        MyBase.Clear()

        'Exit_Handler:
        On Error Resume Next

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Clears the collection and optionally disposes the child LinkedProject objects.
    ''' </summary>
    ''' <remarks>
    ''' Note:  Must be called prior to any Unload.  In the Unload routine, don't bother
    ''' calling because this routine isn't safe during Unload (throws an error).
    ''' However, Unload may use the Clear() routine in this class.
    ''' Renamed ClearALL to ClearCollection; added blnDisposeChildObjects.
    ''' </remarks>
    Public Sub ClearCollection(ByVal blnDisposeChildObjects As Boolean)
        On Error GoTo Err_Handler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod)
            End If
        End If

        If blnDisposeChildObjects Then
            ' Removes from the last 1-based position so the positions still to be removed stay
            ' valid. Each child is disposed through RemoveByIndex.
            Do While MyBase.Count > 0

                Call RemoveByIndex(intPositionIndex:=MyBase.Count)

            Loop
        End If

        ' Runs whatever the argument, so with False the children are dropped without being
        ' disposed.
        MyBase.Clear()

        'exit_handler:
        On Error Resume Next

        If mobjDiag Is Nothing Then
            'Do nothing
        ElseIf mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod)
        End If

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)
            End If
        End If

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Next

    End Sub


    ''' <summary>
    ''' Deletes all LinkedProjects objects from the collection.
    ''' </summary>
    Public Sub DeleteAllLinkedProjects(Optional ByVal blnRaiseEvents As Boolean = True)
        On Error GoTo Err_Handler

        ' Sets the dirty and publishing flags and raises one event even when the collection was
        ' already empty.
        ClearCollection(True)

        If blnRaiseEvents Then
            RaiseEvent LinkedProjectDeleted()
        End If

        If mobjDirty IsNot Nothing Then
            mobjDirty.Dirty = True
        End If

        If mobjPublish IsNot Nothing Then
            mobjPublish.RequiresPublishing = True
        End If

        'Exit_Handler:
        On Error Resume Next

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Deletes a LinkedProjects object from the collection.
    ''' </summary>
    ''' <param name="strLinkedProjectName">Name of the LinkedProjects object to be deleted.</param>
    Public Sub DeleteLinkedProject(ByVal strLinkedProjectName As String, Optional ByVal blnRaiseEvents As Boolean = True)
        On Error GoTo Err_Handler

        ' The name is turned into the same key used when the item was added.
        Remove(mobjFTWin32.GenerateKey(strLinkedProjectName))

        If blnRaiseEvents Then
            RaiseEvent LinkedProjectDeleted()
        End If

        If mobjDirty IsNot Nothing Then
            mobjDirty.Dirty = True
        End If

        If mobjPublish IsNot Nothing Then
            mobjPublish.RequiresPublishing = True
        End If

        'Exit_Handler:
        On Error Resume Next

        Exit Sub

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        ' There is no Resume here, so after a failure the sub ends without raising the event or
        ' setting the flags.
        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

    End Sub

    ''' <summary>
    ''' Deletes an LinkedProjects object from the collection by specifying
    ''' its index in the collection, then disposing of the object.
    ''' </summary>
    ''' <param name="intPositionIndex">The index of the LinkedProjects object
    ''' to be removed.</param>
    ''' <returns>True if the object was removed.</returns>
    Public Function RemoveByIndex(ByVal intPositionIndex As Integer) As Boolean
        ' Positions are 1-based. A position with no item returns False and removes nothing.
        On Error GoTo Err_Handler

        RemoveByIndex = False

        Dim objLinkedProject As CLinkedProject = Nothing

        objLinkedProject = Me.LinkedProject(intPositionIndex)

        If objLinkedProject IsNot Nothing Then
            ' The child is disposed before it is taken out of the collection.
            objLinkedProject.Dispose()
            objLinkedProject = Nothing

            RemoveAt(intPositionIndex)

            RemoveByIndex = True
        End If

Exit_Handler:
        On Error Resume Next

        objLinkedProject = Nothing
        Exit Function

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)
            End If
        End If

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        Resume Exit_Handler

    End Function

    ''' <summary>
    ''' Expose the Count property.
    ''' </summary>
    ''' <value>The Number of objects in the collection.</value>
    ''' <remarks>Used so clients don't have to use MyBase.  It's easier.</remarks>
    Public Overloads Overrides ReadOnly Property Count() As Integer
        'Do not change if being called from Dispose handler
        Get
            Return MyBase.Count
        End Get
    End Property

    ''' <summary>
    ''' Property giving client access to diag.
    ''' </summary>
    ''' <value>The Diag object.</value>
    Public Property Diag() As CDiag
        'Do not change if being called from Dispose handler
        Get
            Return Me.mobjDiag
        End Get
        Set(ByVal Value As CDiag)
            mobjDiag = Value
        End Set
    End Property

    ''' <summary>
    ''' Property giving client access to dirty.
    ''' </summary>
    ''' <value>The Dirty object.</value>
    Public Property Dirty() As CDirty
        'Do not change if being called from Dispose handler
        Get
            Return Me.mobjDirty
        End Get
        Set(ByVal Value As CDirty)
            mobjDirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property for CLinkedProjects class, allows for indexing
    ''' from 1 to n.
    ''' </summary>
    ''' <param name="intPositionIndex">Index of item in the collection.
    ''' Basically, it's the Item method using numeric index.</param>
    ''' <value>LinkedProject object.</value>
    Public Shadows Default ReadOnly Property LinkedProject(ByVal intPositionIndex As Integer) As CLinkedProject
        'Do not change if being called from Dispose handler
        Get
            ' An out-of-range position returns Nothing instead of raising an error.
            If ItemExists(intPositionIndex) Then
                'Let's call the CGeneric_Collection ItemByIndex which will check for bounds just in case.
                Return CType(ItemByIndex(intPositionIndex), CLinkedProject)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the linked project with the given name.
    ''' </summary>
    ''' <value>CLinkedProject object.</value>
    Public Shadows Default ReadOnly Property LinkedProject(ByVal strLinkedProjectName As String) As CLinkedProject
        'Do not change if being called from Dispose handler
        Get
            ' An unknown name returns Nothing.
            If ItemExists(mobjFTWin32.GenerateKey(strLinkedProjectName)) Then
                'Let's call the CGeneric_Collection ItemByKey which will check for bounds just in case.
                Return CType(ItemByKey(mobjFTWin32.GenerateKey(strLinkedProjectName)), CLinkedProject)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    '''  Does the CLinkedProject exist?
    ''' </summary>
    ''' <param name="strLinkedProjectName">Key value.</param>
    ''' <value>
    ''' True if the object was found.
    ''' </value>
    Public ReadOnly Property LinkedProjectExists(ByVal strLinkedProjectName As String) As Boolean
        'Do not change if being called from Dispose handler
        Get
            Dim strKey As String = String.Empty

            On Error GoTo Err_Handler

            LinkedProjectExists = False


            ' Any error while building the key or looking it up leaves the result False.
            strKey = mobjFTWin32.GenerateKey(strLinkedProjectName)
            LinkedProjectExists = ItemExists(strKey)

Exit_Handler:
            On Error Resume Next
            strKey = Nothing

            Exit Property

Err_Handler:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDescription As String = Err.Description

            Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

            Resume Exit_Handler

        End Get
    End Property

    ''' <summary>
    ''' Stored for projects added later and also pushed to every existing child.
    ''' </summary>
    Public WriteOnly Property Edition() As CEdition
        'Do not change if being called from Dispose handler
        Set(ByVal Value As CEdition)
            mobjEdition = Value

            Dim objLinkedProject As CLinkedProject

            For Each objLinkedProject In Me

                objLinkedProject.Edition = Value

            Next
        End Set
    End Property

    Public Property LanguageEngine() As FOXLanguage.CLanguage
        'Do not change if being called from Dispose handler
        Get
            Return Me.mobjLanguage
        End Get
        Set(ByVal Value As FOXLanguage.CLanguage)
            mobjLanguage = Value

            Dim objLinkedProject As CLinkedProject

            For Each objLinkedProject In Me

                ' Overwrites the engine on every child, including one that kept its own engine
                ' when added by object.
                objLinkedProject.LanguageEngine = Value

            Next
        End Set
    End Property

    ''' <summary>
    ''' Property giving client access to publish object.
    ''' </summary>
    ''' <value>The publish object.</value>
    Public Property Publish() As CPublish
        'Do not change if being called from Dispose handler
        Get
            Return Me.mobjPublish
        End Get
        Set(ByVal Value As CPublish)
            Me.mobjPublish = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored for later adds and pushed to every existing child.
    ''' </summary>
    Public Property SessionSettings() As CSessionSettings
        Get
            Return Me.mobjSessionSettings
        End Get
        Set(ByVal Value As CSessionSettings)
            mobjSessionSettings = Value

            Dim objLinkedProject As CLinkedProject

            For Each objLinkedProject In Me

                objLinkedProject.SessionSettings = Value

            Next
        End Set
    End Property

    ''' <summary>
    ''' Converts the object into a common generic type memory structure (List(Of )).
    ''' </summary>
    ''' <returns></returns>
    Public Function ToList() As List(Of CLinkedProject)
        ' The list holds the same child instances, not copies. Disposing the collection disposes
        ' them too.
        Dim lstLinkedProjects As New List(Of CLinkedProject)
        On Error GoTo Err_Handler

        For Each objLinkedProject As CLinkedProject In Me

            lstLinkedProjects.Add(objLinkedProject)

        Next

        'Exit_Handler:
        On Error Resume Next
        Return lstLinkedProjects

Err_Handler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(Reflection.MethodBase.GetCurrentMethod, intErrNum, strErrDescription)

        ' After a logged error the loop carries on, so the returned list may be partial.
        Resume Next

    End Function

End Class
