' Keeps the set of Excel connections, each stored under a single upper-case letter as its
' collection key, and ties them to live Excel workbooks. New connections come through
' AddExcelConnection, which checks the letter and either updates an existing entry or passes a new
' one to AddExcelConnectionByObject. UpdateExcelConnection changes the letter and re-keys the
' connection, and the delete methods remove connections. Adding, updating and deleting can notify
' listeners through the events declared here and set the shared Dirty flag, so Dirty, Publish,
' Core and ExcelApps are expected to be assigned before those methods run. Live workbook
' references are matched by object identity and refreshed by SynchExcelReferences, which passes
' each open workbook of ExcelApps to StoreWorkbookReferenceWithConnection. Errors are logged
' through the Diag trace and FOXDiag.MyPrintErr and are not rethrown.
Imports Excel = Microsoft.Office.Interop.Excel

<ComClass()> _
Public Class CExcelConnections
    Inherits FOXCollection.CGeneric_Collection

#Region "EVENT DECLARATIONS"
    ''' <summary>
    ''' Raised after a new connection has been stored under its letter key.
    ''' </summary>
    Public Event ExcelConnectionAdded(ByVal objExcelConnection As CExcelConnection)
    ''' <summary>
    ''' strOriginalLetter is the letter the connection had before the update, so listeners can find
    ''' entries still held under the old letter.
    ''' </summary>
    Public Event ExcelConnectionChanged(ByVal objExcelConnection As CExcelConnection, ByVal strOriginalLetter As String)
    ''' <summary>
    ''' Carries only the letter. DeleteExcelConnection raises it after the connection is removed,
    ''' and DeleteAllExcelConnections raises it while the connection is still present.
    ''' </summary>
    Public Event ExcelConnectionDeleted(ByVal strLetter As String)
    ''' <summary>
    ''' Raised by HighlightExcelConnection without checking that the letter exists.
    ''' </summary>
    Public Event HighlightExcelConnectionEvent(ByVal strLetter As String)
    ''' <summary>
    ''' Raised during UpdateExcelConnection when the letter changes, before ExcelConnectionChanged.
    ''' </summary>
    Public Event UpdateWorkbookLetterInAllActionsEvent(ByVal strOldLetter As String, ByVal strNewLetter As String)
#End Region

#Region "PROPERTIES"
    Private mobjDiag As FOXDiag.CDiag
    Public Property Diag() As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value

            ' Pushes the new diagnostics object to the connections already held.
            ' AddExcelConnection sets it on new connections, while AddExcelConnectionByObject
            ' leaves the passed object's own Diag as it is.
            For Each objExcelConnection As CExcelConnection In Me
                objExcelConnection.Diag = value
            Next objExcelConnection
        End Set
    End Property

    ''' <summary>
    ''' Shared change flag. Adding, deleting and updating set Dirty to True, so it must be assigned
    ''' before those methods run.
    ''' </summary>
    Private mobjDirty As FOXCore.CDirty
    Public Property Dirty() As FOXCore.CDirty
        Get
            Dirty = mobjDirty
        End Get
        Set(ByVal value As FOXCore.CDirty)
            mobjDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Used to translate stored workbook names and letters before comparing them. ConnectionExists,
    ''' GetConnectionFromLetter and StoreWorkbookReferenceWithConnection depend on it.
    ''' </summary>
    Private mobjCore As FOXCore.CCore
    Public Property Core As FOXCore.CCore
        Get
            Return mobjCore
        End Get
        Set(ByVal value As FOXCore.CCore)
            mobjCore = value
        End Set
    End Property

    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return MyBase.Count
        End Get
    End Property

    ''' <summary>
    ''' Source of running Excel instances and their open workbooks for SynchExcelReferences.
    ''' </summary>
    Private mobjExcelApps As CExcelApps
    Public Property ExcelApps As CExcelApps
        Get
            ExcelApps = mobjExcelApps
        End Get
        Set(value As CExcelApps)
            mobjExcelApps = value
        End Set
    End Property

    ''' <summary>
    ''' The keyed and positional lookups return Nothing for a missing index or letter instead of
    ''' raising an error, so callers test for Nothing. The loops in this class count positions from
    ''' 1.
    ''' </summary>
    Default Public ReadOnly Property ExcelConnection(ByVal intPositionIndex As Integer) As CExcelConnection
        Get
            If MyBase.ItemExists(intPositionIndex) Then
                Return CType(MyBase.ItemByIndex(intPositionIndex), CExcelConnection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The key is the connection letter as stored, which the add paths make upper-case.
    ''' </summary>
    Default Public ReadOnly Property ExcelConnection(ByVal strKey As String) As CExcelConnection
        Get
            If MyBase.ItemExists(strKey) Then
                Return CType(MyBase.ItemByKey(strKey), CExcelConnection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as the positional default property, under a plain name.
    ''' </summary>
    Public ReadOnly Property Item(ByVal intPositionIndex As Integer) As CExcelConnection
        Get
            If MyBase.ItemExists(intPositionIndex) Then
                Return CType(MyBase.ItemByIndex(intPositionIndex), CExcelConnection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ItemByStrKey(ByVal strKey As String) As CExcelConnection
        Get
            If MyBase.ItemExists(strKey) Then
                Return CType(MyBase.ItemByKey(strKey), CExcelConnection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' RequiresPublishing is set on add and delete, and on update only when the letter changes.
    ''' </summary>
    Private mobjPublish As FOXCore.CPublish
    Public Property Publish As FOXCore.CPublish
        Get
            Publish = mobjPublish
        End Get
        Set(Value As FOXCore.CPublish)
            mobjPublish = Value
        End Set
    End Property
#End Region


#Region "FUNCTIONS"
    ''' <summary>
    ''' Returns True when the letter is valid and the connection was created or updated. An existing
    ''' letter is not an error: it goes to UpdateExcelConnection with the same letter, which
    ''' replaces the workbook name and the note.
    ''' </summary>
    Public Function AddExcelConnection(ByVal strLetter As String, ByVal strWorkbookName As String, strNote As String) As Boolean
        Dim objExcelConnection As CExcelConnection = Nothing

        On Error GoTo ErrorHandler

        AddExcelConnection = False

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "strLetter = '" & strLetter & "', strWorkbookName = '" & strWorkbookName & "'")
            End If
        End If

        Dim blnInvalid As Boolean = False

        ' The letter is normalised first so that the check and the key use the same form. Example:
        ' ' b ' becomes 'B' (code 66) and passes, 'AB' fails the length test, and '1' (code 49)
        ' fails the range test.
        strLetter = UCase(Trim(strLetter))

        If Len(strLetter) <> 1 Then
            'Exit if more than one character passed in
            blnInvalid = True
        ElseIf Asc(strLetter) < 65 Or Asc(strLetter) > 90 Then
            'Exit if invalid character passed in
            blnInvalid = True
        End If

        ' Leaves the result False.
        If blnInvalid Then GoTo ExitHere

        If Me.ItemExists(strLetter) Then
            ' The old and new letters are equal, so no re-keying happens. Only the name, the note
            ' and the live workbook binding can change.
            Call UpdateExcelConnection(strLetter, strLetter, strWorkbookName, strNote, blnUpdateNote:=True)
        Else
            objExcelConnection = New CExcelConnection

            With objExcelConnection
                .Diag = mobjDiag
                .Letter = strLetter
                .WorkbookName = strWorkbookName
                .Note = strNote
            End With

            ' A False here, when LetterIsAvailable rejects the letter, also leaves the result
            ' False.
            If Not AddExcelConnectionByObject(objExcelConnection) Then GoTo ExitHere
        End If

        AddExcelConnection = True

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing

        Exit Function

' Resume Next returns to the statement after the one that failed, so the method keeps running
' after logging. The same pattern repeats in most handlers below.
ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next

    End Function

    ''' <summary>
    ''' Stores a connection built by the caller under its letter. Only an empty letter or one
    ''' already in use is rejected here; the A to Z range that AddExcelConnection enforces is not
    ''' checked. The Letter on the passed object is rewritten trimmed and upper-case.
    ''' </summary>
    Public Function AddExcelConnectionByObject(ByVal objExcelConnection As CExcelConnection) As Boolean

        On Error GoTo ErrorHandler

        ' Passing Nothing returns False before any tracing.
        If objExcelConnection Is Nothing Then
            GoTo ExitHere
        End If

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "strLetter = '" & objExcelConnection.Letter & "', strWorkbookName = '" & objExcelConnection.WorkbookName & "'")
            End If
        End If

        AddExcelConnectionByObject = False

        With objExcelConnection
            .Letter = UCase(Trim(.Letter))

            ' Keeps letters unique, because the letter is the collection key.
            If LetterIsAvailable(.Letter) = False Then
                GoTo ExitHere
            End If

            Call Me.Add(objExcelConnection, objExcelConnection.Letter)

            ' Raised only after the item is in the collection, so handlers can already look it up
            ' by letter.
            RaiseEvent ExcelConnectionAdded(objExcelConnection)
        End With

        ' Both shared objects must be assigned at this point.
        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True

        AddExcelConnectionByObject = True

ExitHere:
        On Error Resume Next

        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Empties the collection without raising ExcelConnectionDeleted and without setting Dirty or
    ''' Publish. DeleteAllExcelConnections is the version that does both.
    ''' </summary>
    Public Overloads Overrides Sub Clear()

        On Error GoTo ErrorHandler

        MyBase.Clear()

ExitHere:
        On Error Resume Next

        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String

        intErr = Err.Number
        strErr = Err.Description

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)

        Resume Next

    End Sub

    ''' <summary>
    ''' Detaches this exact workbook object, compared by reference with Is, from every connection
    ''' that holds it. Several connections may hold the same workbook, so the loop does not stop at
    ''' the first match.
    ''' </summary>
    Public Function ClearWorkbookReference(ByVal objLiveExcelWorkbook As Excel.Workbook) As Boolean


        On Error GoTo ErrorHandler

        Dim objExcelConnection As CExcelConnection

        For Each objExcelConnection In Me
            If objExcelConnection.LiveExcelWorkbook Is objLiveExcelWorkbook Then
                objExcelConnection.LiveExcelWorkbook = Nothing
            End If
        Next objExcelConnection

ExitHere:
        On Error Resume Next

        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Finds the first connection whose translated workbook name equals strWorkbookName exactly and
    ''' returns its letter through strLetter. strLetter is left unchanged when nothing matches.
    ''' </summary>
    Public Function ConnectionExists(ByVal strWorkbookName As String, Optional ByRef strLetter As String = "") As Boolean
        Dim objConnection As CExcelConnection

        On Error GoTo ErrorHandler

        Dim intLoop As Integer

        ConnectionExists = False

        Dim intConnectionCount As Integer = Me.Count()

        ' Count is read once before the loop; the loop only reads items, so the value stays valid.
        For intLoop = 1 To intConnectionCount
            objConnection = Me.ExcelConnection(intLoop)

            If mobjCore.TranslateEntireString(objConnection.WorkbookName) = strWorkbookName Then
                ConnectionExists = True
                strLetter = objConnection.Letter
                Exit For
            End If
        Next

ExitHere:
        On Error Resume Next
        objConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Same search, but the stored name is compared with the Name of the wrapped Excel workbook.
    ''' Unlike StoreWorkbookReferenceWithConnection, this does not also try the file-name part of
    ''' the stored name.
    ''' </summary>
    Public Function ConnectionExists(ByVal objExcelWorkbook As CExcelWorkbook, Optional ByRef strLetter As String = "") As Boolean
        Dim objConnection As CExcelConnection

        On Error GoTo ErrorHandler

        Dim intLoop As Integer

        ConnectionExists = False

        Dim intConnectionCount As Integer = Me.Count()

        For intLoop = 1 To intConnectionCount
            objConnection = Me.ExcelConnection(intLoop)

            If mobjCore.TranslateEntireString(objConnection.WorkbookName) = objExcelWorkbook.ExcelWorkbook.Name Then
                ConnectionExists = True
                strLetter = objConnection.Letter
                Exit For
            End If
        Next

ExitHere:
        On Error Resume Next
        objConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next

    End Function

    ''' <summary>
    ''' strLetter is passed to Remove as given, without the trimming and upper-casing that the add
    ''' paths apply.
    ''' </summary>
    Public Sub DeleteExcelConnection(ByVal strLetter As String)
        On Error GoTo ErrorHandler

        Me.Remove(strLetter)

        RaiseEvent ExcelConnectionDeleted(strLetter)

        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True

ExitHere:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        ' Unlike the other handlers, this one resumes at ExitHere, so when Remove fails the event
        ' is not raised and the flags are not set.
        Resume ExitHere

    End Sub


    ''' <summary>
    ''' With blnRaiseEvents False the collection is emptied silently, but Dirty and Publish are
    ''' still set, even when nothing was held.
    ''' </summary>
    Public Sub DeleteAllExcelConnections(ByVal blnRaiseEvents As Boolean)
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        If blnRaiseEvents Then
            ' Events are raised before the clear, while every connection is still present.
            For Each objExcelConnection In Me
                RaiseEvent ExcelConnectionDeleted(objExcelConnection.Letter)
            Next objExcelConnection
        End If

        MyBase.Clear()

        mobjDirty.Dirty = True
        mobjPublish.RequiresPublishing = True

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Marks as last targeted each connection bound to this exact workbook object and unmarks all
    ''' the others. If several connections share the workbook, all of them are marked. Passing
    ''' Nothing leaves every flag as it was.
    ''' </summary>
    Public Sub FlagLastTargetedConnection(ByVal objLiveExcelWorkbook As Excel.Workbook)
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        If objLiveExcelWorkbook Is Nothing Then Exit Sub

        For Each objExcelConnection In Me
            With objExcelConnection
                If .LiveExcelWorkbook Is objLiveExcelWorkbook Then
                    .LastTargeted = True
                Else
                    .LastTargeted = False
                End If
            End With
        Next objExcelConnection

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Compares with the stored letter without trimming or upper-casing. A letter that matches no
    ''' connection clears every flag.
    ''' </summary>
    Public Sub FlagLastTargetedConnection(ByVal strLetter As String)
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        For Each objExcelConnection In Me
            With objExcelConnection
                If .Letter = strLetter Then
                    .LastTargeted = True
                Else
                    .LastTargeted = False
                End If
            End With
        Next objExcelConnection

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' The letter is translated through Core before the comparison, so it can be passed in
    ''' untranslated form. The scan compares the Letter property instead of using the key lookup,
    ''' and returns the first match or Nothing.
    ''' </summary>
    Public Function GetConnectionFromLetter(ByVal strLetter As String) As CExcelConnection
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        GetConnectionFromLetter = Nothing

        strLetter = mobjCore.TranslateEntireString(strLetter)

        For Each objExcelConnection In Me
            If objExcelConnection.Letter = strLetter Then
                GetConnectionFromLetter = objExcelConnection
                Exit For
            End If
        Next objExcelConnection

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Matches by identity with Is and returns the first connection bound to that workbook, or
    ''' Nothing.
    ''' </summary>
    Public Function GetConnectionFromLiveExcelWorkbook(ByVal objLiveExcelWorkbook As Excel.Workbook) As CExcelConnection
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        GetConnectionFromLiveExcelWorkbook = Nothing

        For Each objExcelConnection In Me
            If objExcelConnection.LiveExcelWorkbook Is objLiveExcelWorkbook Then
                GetConnectionFromLiveExcelWorkbook = objExcelConnection
                Exit For
            End If
        Next objExcelConnection

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Scans A to Z (codes 65 to 90) and returns the first free letter through strLetter. Example:
    ''' with A and B taken, strLetter becomes 'C'. When all 26 letters are taken, the result is
    ''' False and strLetter is left untouched.
    ''' </summary>
    Public Function GetNextAvailableLetter(ByRef strLetter As String) As Boolean

        On Error GoTo ErrorHandler

        Dim blnFoundLetter As Boolean = False

        Dim intLetterAsciiValue As Integer
        For intLetterAsciiValue = Asc("A") To Asc("Z")
            If LetterIsAvailable(Chr(intLetterAsciiValue)) Then
                blnFoundLetter = True
                Exit For
            End If
        Next intLetterAsciiValue

        ' After Exit For the loop variable still holds the code that was found; without a find it
        ' has run past Z, which is why this check is needed.
        If blnFoundLetter = True Then
            strLetter = Chr(intLetterAsciiValue)
        End If

ExitHere:
        On Error Resume Next
        GetNextAvailableLetter = blnFoundLetter

        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next

    End Function

    ''' <summary>
    ''' Counts the connections whose TempConnection is False.
    ''' </summary>
    Public Function GetPermanentConnectionCount() As Integer
        Dim objExcelConnection As CExcelConnection

        Dim intPermanentConnectionCount As Integer = 0

        On Error GoTo ErrorHandler

        GetPermanentConnectionCount = 0

        For Each objExcelConnection In Me
            If objExcelConnection.TempConnection = False Then
                intPermanentConnectionCount = intPermanentConnectionCount + 1
            End If
        Next objExcelConnection

        GetPermanentConnectionCount = intPermanentConnectionCount

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:

        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Only raises the event; the letter is not looked up or validated.
    ''' </summary>
    Public Sub HighlightExcelConnection(ByVal strLetter As String)

        On Error GoTo ErrorHandler

        RaiseEvent HighlightExcelConnectionEvent(strLetter)

        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Sub

    ''' <summary>
    ''' Any exception from the base check gives False, the default value of the implicit return
    ''' variable.
    ''' </summary>
    Public Overloads Overrides Function ItemExists(ByVal strLetter As String) As Boolean
        Try
            ItemExists = MyBase.ItemExists(strLetter)
        Catch ex As Exception

        End Try
        Return ItemExists
    End Function

    ''' <summary>
    ''' An exception skips the Return, so the function falls through to its end and returns False.
    ''' </summary>
    Public Function ItemExistsByKey(ByVal strKey As String) As Boolean
        Try
            Return MyBase.ItemExists(strKey)
        Catch ex As Exception

        End Try
    End Function
    Public Function ItemExistsByPosIndex(ByVal intPositionIndex As Integer) As Boolean
        Try
            Return MyBase.ItemExists(intPositionIndex)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Returns the live workbook of the first connection flagged LastTargeted. It returns Nothing
    ''' when no connection is flagged or when the flagged connection has no live workbook bound.
    ''' </summary>
    Public Function LastTargetedWorkbook() As Excel.Workbook
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        LastTargetedWorkbook = Nothing

        For Each objExcelConnection In Me
            If objExcelConnection.LastTargeted = True Then
                LastTargetedWorkbook = objExcelConnection.LiveExcelWorkbook
                Exit For
            End If
        Next objExcelConnection

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' The letter is normalised before comparing, so ' c ' is checked as 'C', and blank input
    ''' returns False. The range is not checked: 'AB' or '1' returns True when no connection uses
    ''' it.
    ''' </summary>
    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        LetterIsAvailable = False

        strLetter = UCase(Trim(strLetter))

        If strLetter = "" Then GoTo ExitHere

        For Each objExcelConnection In Me
            If objExcelConnection.Letter = strLetter Then
                GoTo ExitHere
            End If
        Next objExcelConnection

        LetterIsAvailable = True

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:

        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Removes every connection with TempConnection set. When tracing is on, it writes a trace
    ''' entry at level 8 for each one removed.
    ''' </summary>
    Public Sub RemoveTempConnections()
        Dim objConnection As CExcelConnection = Nothing

        On Error GoTo ErrorHandler

        Dim intStart As Integer = 1, intLoop As Integer

RestartLoop:

        ' Me.Count is evaluated only when the For starts, which is why the loop is re-entered
        ' after each removal.
        For intLoop = intStart To Me.Count
            objConnection = ExcelConnection(intLoop)

            If objConnection.TempConnection Then
                'kill any temp connections left over
                'but debug it just in case
                If (Not (mobjDiag) Is Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Found TEMP Excel Connection -> Remove from Collection -> (ConnectionLetter=" & objConnection.Letter & ", WorkbookName='" & objConnection.WorkbookName & "')",
                                              intTraceLevelTypeCode:=8)
                    End If
                End If

                objConnection = Nothing
                Me.RemoveAt(intLoop)
                ' Removing an item shifts the later items down, so the scan resumes at the same
                ' position. Example: with A and B temporary and C permanent, A is removed at 1,
                ' then B (now at 1) is removed, then C (alone at 1) is kept.
                intStart = intLoop
                GoTo RestartLoop
            End If
        Next intLoop

ExitHere:
        On Error Resume Next
        objConnection = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String

        intErr = Err.Number
        strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Binds objLiveWorkbook to every connection whose translated stored name equals the workbook's
    ''' Name, either in full or by its file-name part. Example: a stored 'Reports\Sales.xlsx'
    ''' matches a workbook named 'Sales.xlsx'. Connections that do not match keep whatever reference
    ''' they already had.
    ''' </summary>
    Public Function StoreWorkbookReferenceWithConnection(ByVal objLiveWorkbook As Excel.Workbook) As Boolean
        Dim objExcelConnection As CExcelConnection

        On Error GoTo ErrorHandler

        If Me.Count > 0 Then
            For Each objExcelConnection In Me
                'Change so that can compare live workbook name to live workbook name as well
                ' (passed in workbook has no path info)
                If objLiveWorkbook.Name = mobjCore.TranslateEntireString(objExcelConnection.WorkbookName) OrElse
                            objLiveWorkbook.Name = System.IO.Path.GetFileName(mobjCore.TranslateEntireString(objExcelConnection.WorkbookName)) Then
                    objExcelConnection.LiveExcelWorkbook = objLiveWorkbook
                End If
            Next
        End If

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Function

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Refreshes the list of Excel apps, then offers each open workbook to
    ''' StoreWorkbookReferenceWithConnection. It only sets references, so a connection whose
    ''' workbook has closed keeps its earlier one unless it is cleared elsewhere, as
    ''' UpdateExcelConnection does when the name changes.
    ''' </summary>
    Public Sub SynchExcelReferences()
        Dim objExcelApp As CExcelApp
        Dim objExcelWorkbook As CExcelWorkbook

        On Error GoTo ErrorHandler

        ' The refresh comes first so that the loop below sees the current workbooks.
        mobjExcelApps.RefreshExcelAppsAndWorkbooks()

        'Update all of the workbooks to be sure that the excel
        'connections is updated with the proper workbook
        For Each objExcelApp In mobjExcelApps
            For Each objExcelWorkbook In objExcelApp.ExcelWorkbooks
                'Use the following for when object "Is" the same
                Call Me.StoreWorkbookReferenceWithConnection(objExcelWorkbook.ExcelWorkbook)
            Next
        Next

ExitHere:
        On Error Resume Next
        objExcelWorkbook = Nothing
        objExcelApp = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String

        intErr = Err.Number
        strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Returns a new List of the connections held. Adding to or removing from the list does not
    ''' change the collection.
    ''' </summary>
    Public Function ToList() As List(Of CExcelConnection)

        On Error GoTo ErrorHandler

        ToList = CType(MyBase.BaseGetAllValues(GetType(CExcelConnection)), CExcelConnection()).ToList

ExitHere:
        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim intErr As Integer : Dim strErr As String
        intErr = Err.Number : strErr = Err.Description
        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
        Resume Next
    End Function

    ''' <summary>
    ''' Changes a connection's letter, workbook name and note, finding it by its current key
    ''' strOrigLetter. If no connection has that key, the method returns without effect.
    ''' </summary>
    Public Sub UpdateExcelConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strWorkbookName As String, ByVal strNote As String,
                                     Optional ByVal blnUpdateNote As Boolean = True)
        Dim objExcelConnection As CExcelConnection

        Dim blnLetterChanged As Boolean = False

        On Error GoTo ErrorHandler

        objExcelConnection = Me.ExcelConnection(strOrigLetter)

        If objExcelConnection Is Nothing Then
            GoTo ExitHere
        End If

        ' Only the new letter is normalised here. It is not checked against A to Z; a letter that
        ' another connection uses leaves everything unchanged.
        strNewLetter = UCase(Trim(strNewLetter))
        ' Keeping the same letter is allowed. A different letter must be free, otherwise nothing
        ' changes.
        If objExcelConnection.Letter <> strNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then GoTo ExitHere

        With objExcelConnection
            ' Nothing is done when no field differs. The note is compared even when blnUpdateNote
            ' is False, so a difference in the note alone still runs the steps below while the
            ' note itself stays as it was.
            If .Letter = strNewLetter AndAlso
                .WorkbookName = strWorkbookName AndAlso
                .Note = strNote Then GoTo ExitHere
        End With

        With objExcelConnection
            If .Letter <> strNewLetter Then
                blnLetterChanged = True
            End If

            .Letter = strNewLetter

            If .WorkbookName <> strWorkbookName Then
                ' Dropping the live reference lets SynchExcelReferences rebind the connection to a
                ' workbook with the new name.
                .LiveExcelWorkbook = Nothing
                .WorkbookName = strWorkbookName
            End If

            If blnUpdateNote = True Then
                .Note = strNote
            End If
        End With

        ' The letter is the collection key, so a new letter means removing the old key and adding
        ' the connection under the new one.
        If strOrigLetter <> strNewLetter Then
            Me.Remove(strOrigLetter)
            Me.Add(objExcelConnection, strNewLetter)
        End If

        ' Runs after the re-keying, so the rebinding works with the final key.
        SynchExcelReferences()

        ' Listeners replace references to the old letter before ExcelConnectionChanged is raised.
        If strOrigLetter <> strNewLetter Then
            Call UpdateWorkbookLetterInAllActions(strOrigLetter, strNewLetter)
        End If

        RaiseEvent ExcelConnectionChanged(objExcelConnection, strOrigLetter)

        ' Example: ('A', 'B', same name, same note) re-keys A to B and sets both Dirty and
        ' Publish, while changing only the workbook name sets Dirty alone.
        mobjDirty.Dirty = True

        ' if the letter has changed need to republish
        '(allow a name change to not require republishing)
        If blnLetterChanged Then
            mobjPublish.RequiresPublishing = True
        End If

ExitHere:
        On Error Resume Next
        objExcelConnection = Nothing
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String

        intErr = Err.Number
        strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)

        Resume Next
    End Sub

    ''' <summary>
    ''' Raises the event inside the common error handling.
    ''' </summary>
    Private Sub UpdateWorkbookLetterInAllActions(ByVal strOldLetter As String, ByVal strNewLetter As String)

        On Error GoTo ErrorHandler

        RaiseEvent UpdateWorkbookLetterInAllActionsEvent(strOldLetter, strNewLetter)

ExitHere:

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErr As Integer : Dim strErr As String

        intErr = Err.Number
        strErr = Err.Description

        If (Not (mobjDiag) Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)
            End If
        End If

        Call FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErr, strErr)

        Resume Next
    End Sub
#End Region
End Class
