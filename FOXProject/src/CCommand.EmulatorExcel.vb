' Defines undoable commands that edit, delete or add emulator and Excel connections in a CProject.
' Each command stores the project and everything it needs to apply and reverse its change. Execute
' changes the project's EmulatorConnections or ExcelConnections collection, and Undo reverses that
' change. Execute and Undo can be called alternately more than once, because the stored old and
' new values never change after construction. ItemType, GetView and GetSelection report the kind
' of undo item, the view to show and the connection letters to select. In every method, an error
' is logged through MyPrintErr and execution resumes at the next statement, so no exception
' reaches the caller.
Option Strict Off
Option Explicit On

Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXEnum.modProject
Imports MibeVik
Imports FOXTechHllapi
Imports System.Reflection

Partial Public Class CCommand
    Implements IDisposable

#Region "Command Classes"


#Region "Emulator Command Classes"

    ''' <summary>
    ''' Add a collection of Emulator connections to the project
    ''' </summary>
    Partial Friend Class CEmulator_AddMultipleConnections
        Implements IViewsCommand

        ''' <summary>
        ''' Builds the selection from the letter of each connection in mlstEmulatorConnections, in
        ''' list order. Letters are read when this is called, not when the command was created.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            For Each Connection In mlstEmulatorConnections
                lstSelection.Add(Connection.Letter)
            Next

            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

' Shared handler pattern: it captures Err.Number and Err.Description before logging them with the
' failing method, then Resume Next continues at the statement after the one that failed. Inside a
' For Each body, the next statement is the loop's Next, so a failure on one item skips only that
' item.
ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next
        End Function


    End Class

    ''' <summary>
    ''' Class representing the editing of an Emulator Connection
    ''' </summary>
    Friend Class CEmulator_EditConnection
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose EmulatorConnections collection Execute and Undo change. It is set once in
        ''' the constructor.
        ''' </summary>
        Private mobjProject As CProject
        Private mstrOldLetter As String
        ''' <summary>
        ''' The mxxOld fields keep the original values for Undo, and the mxxNew fields keep the
        ''' requested values for Execute. Neither set is written after construction, so Execute and
        ''' Undo can alternate any number of times.
        ''' </summary>
        Private mvenmOldEmulator As genmEmulatorType
        Private mvenmOldHost As genmHostType
        Private mstrOldShortName As String
        Private mstrOldNote As String
        Private mstrNewLetter As String
        Private mvenmNewEmulator As genmEmulatorType
        Private mstrNewShortName As String
        Private mvenmNewHost As genmHostType
        Private mstrNewNote As String
        ''' <summary>
        ''' Connection found by the old letter at construction. It acts as the "original exists"
        ''' test in Execute and Undo and supplies the letter for GetSelection. Execute and Undo both
        ''' replace it with a fresh lookup by the letter they just set.
        ''' </summary>
        Private mobjEmulatorConnection As CEmulatorConnection

        ''' <summary>
        ''' Returns the undo item kind for an emulator connection edit. Nothing else varies here.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemEditEmulatorConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Captures the original values before any change is made, so Undo can restore them later.
        ''' The new values are only stored here; Execute is the step that applies them.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                       ByVal strOldLetter As String,
                       ByVal strNewLetter As String,
                       ByVal venmEmulator As genmEmulatorType,
                       ByVal venmHost As genmHostType,
                       ByVal strShortName As String,
                       ByVal strNote As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject

            'Get the original
            mobjEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(strOldLetter)

            'Save relevant items of the original
            With mobjEmulatorConnection
                ' If strOldLetter matches no connection, each property read from the With object
                ' fails. Those failures are logged and the old fields other than the letter keep
                ' their defaults. mobjEmulatorConnection stays Nothing, so Execute and Undo then
                ' do nothing.
                mstrOldLetter = strOldLetter
                mvenmOldEmulator = .EmulatorType
                mvenmOldHost = .HostType
                mstrOldShortName = .ShortName
                mstrOldNote = .Note
            End With

            'Save the new items
            mstrNewLetter = strNewLetter
            ' The new emulator type, host type, short name and note replace the old values as a
            ' whole set. They are not merged with the old values.
            mvenmNewEmulator = venmEmulator
            mvenmNewHost = venmHost
            mstrNewShortName = strShortName
            mstrNewNote = strNote

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Update the connection
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            ' Renames and updates the connection from the old letter to the new one, then looks it
            ' up again by the new letter. For example, with old "A" and new "C", the connection is
            ' changed under "A" and the field then holds the connection found at "C". A later
            ' GetSelection therefore returns ["C"].
            On Error GoTo ErrorHandler

            'If the original exists
            If mobjEmulatorConnection IsNot Nothing Then

                'Update the connection
                mobjProject.EmulatorConnections.UpdateEmulatorConnection(mstrOldLetter,
                                                                          mstrNewLetter,
                                                                         mvenmNewEmulator,
                                                                         mvenmNewHost,
                                                                         mstrNewShortName,
                                                                         mstrNewNote,
                                                                         True)

                'Get the new letter
                mobjEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(mstrNewLetter)

            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Update back to the original
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            ' Mirrors Execute with the letters swapped: the connection now under the new letter is
            ' updated back to the old letter and all old values. Continuing the example, "C"
            ' becomes "A" again and GetSelection returns ["A"]. If the lookup after an Execute
            ' returned Nothing, the guard skips this step.
            On Error GoTo ErrorHandler

            'If the original exists
            If mobjEmulatorConnection IsNot Nothing Then

                'Update back to the original
                mobjProject.EmulatorConnections.UpdateEmulatorConnection(mstrNewLetter,
                                                                         mstrOldLetter,
                                                                         mvenmOldEmulator,
                                                                         mvenmOldHost,
                                                                         mstrOldShortName,
                                                                         mstrOldNote,
                                                                         True)

                'Get the old letter
                mobjEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(mstrOldLetter)

            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns the emulator connection view so the caller can switch to it after an Execute or
        ''' Undo.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            GetView = genmViewCenterView.genmViewEmulatorConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Returns a one-item list with the current connection's letter.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            ' If mobjEmulatorConnection is Nothing, reading Letter fails. The handler resumes at
            ' the assignment below, so the caller gets an empty list instead of an error.
            lstSelection.Add(mobjEmulatorConnection.Letter)
            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Class representing the deletion of an Emulator Connection
    ''' </summary>
    Friend Class CEmulator_DeleteConnection
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose EmulatorConnections collection this command removes from and adds back to.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Connection objects captured at construction. Undo re-adds these same objects, so
        ''' everything they hold comes back unchanged, not just their letters.
        ''' </summary>
        Private mlstEmulatorConnections As List(Of CEmulatorConnection)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemDeleteEmulatorConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Resolves each letter to its connection object now, in the given order. Execute later
        ''' deletes by each object's own Letter, so a rename made between construction and Execute
        ''' is followed.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, lstConnectionLetters As List(Of String))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstEmulatorConnections = New List(Of CEmulatorConnection)

            For Each strLetter In lstConnectionLetters
                mlstEmulatorConnections.Add(objProject.EmulatorConnections.EmulatorConnection(strLetter))
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Single-letter form of the list constructor: it resolves one letter to its connection
        ''' object.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strLetter As String)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstEmulatorConnections = New List(Of CEmulatorConnection)
            mlstEmulatorConnections.Add(objProject.EmulatorConnections.EmulatorConnection(strLetter))

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Uses the given connection object directly, without a lookup by letter.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal objConnection As CEmulatorConnection)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstEmulatorConnections = New List(Of CEmulatorConnection)
            mlstEmulatorConnections.Add(objConnection)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Remove the connection from the collection in the project
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            ' Deletes each captured connection by its current letter, in list order. An entry that
            ' fails is logged and the loop goes on with the next one.
            On Error GoTo ErrorHandler

            For Each EmulatorConnection In mlstEmulatorConnections
                mobjProject.EmulatorConnections.DeleteEmulatorConnection(EmulatorConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Add the connection back to the collection in the project
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            ' Adds the captured objects back to the project in the same order Execute removed
            ' them.
            On Error GoTo ErrorHandler

            For Each EmulatorConnection In mlstEmulatorConnections
                mobjProject.EmulatorConnections.AddEmulatorConnectionByObject(EmulatorConnection)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            GetView = genmViewCenterView.genmViewEmulatorConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Reports the letters of all captured connections, read from the objects when this is
        ''' called.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            For Each Connection In mlstEmulatorConnections
                lstSelection.Add(Connection.Letter)
            Next

            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next
        End Function

    End Class

#End Region

#Region "Excel Command Classes"

    ''' <summary>
    ''' Class representing the addition of an Excel Connection
    ''' </summary>
    Friend Class CExcel_AddConnection
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose ExcelConnections collection this command adds to and removes from.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Letter, workbook name and note used to create the connection on the first Execute. Undo
        ''' and GetSelection also use mstrLetter.
        ''' </summary>
        Private mstrLetter As String
        Private mstrWorkbookName As String
        Private mstrNote As String
        ''' <summary>
        ''' Nothing until the first Execute creates the connection. After that it holds the created
        ''' object, so later Executes re-add that same object instead of building a new one.
        ''' </summary>
        Private mobjExcelConnection As CExcelConnection

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemAddExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Only stores the values. No connection exists in the project until Execute runs.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                       ByVal strLetter As String,
                       ByVal strWorkbookName As String,
                       ByVal strNote As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject
            mstrLetter = strLetter
            mstrWorkbookName = strWorkbookName
            mstrNote = strNote

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Add the connection to the collection in the project
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            On Error GoTo ErrorHandler

            ' On the first run, creates the connection from the stored values and keeps the
            ' resulting object. On any later run (redo after Undo), re-adds that kept object, so
            ' it is the same instance each time.
            If mobjExcelConnection Is Nothing Then

                'Add the new item 
                mobjProject.ExcelConnections.AddExcelConnection(mstrLetter, mstrWorkbookName, mstrNote)

                'Get the new letter
                mobjExcelConnection = mobjProject.ExcelConnections.GetConnectionFromLetter(mstrLetter)
            Else
                ' Reached only after an earlier Execute stored a non-Nothing object from the
                ' lookup by mstrLetter.
                mobjProject.ExcelConnections.AddExcelConnectionByObject(mobjExcelConnection)
            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Remove the connection from the collection in the project
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            ' Deletes by the letter given at construction, not by the kept object's current
            ' letter. A rename made after Execute would therefore not be followed here.
            On Error GoTo ErrorHandler

            'Delete the new item 
            mobjProject.ExcelConnections.DeleteExcelConnection(mstrLetter)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns the Excel connection view, the same view used by every Excel command in this
        ''' file.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            GetView = genmViewCenterView.genmViewExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            ' Always a one-item list holding the constructor's letter, whether or not Execute has
            ' run.
            lstSelection.Add(mstrLetter)
            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Add a collection of Excel connections to the project
    ''' </summary>
    Friend Class CExcel_AddMultipleConnections
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' This is the caller's list itself, not a copy. Later changes the caller makes to that
        ''' list also change what Execute and GetSelection act on. Undo acts on the connections the
        ''' last Execute added.
        ''' </summary>
        Private lstExcelConnections As List(Of MibeVik.CExcelConnection)
        ''' <summary>
        ''' Connections that the latest Execute actually added. This list is rebuilt on every
        ''' Execute, and Undo works only on this list.
        ''' </summary>
        Private mlstAddedExcelConnections As New List(Of MibeVik.CExcelConnection)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemAddMultipleExcelConnections
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Keeps a reference to the given list and does not copy it. No connection is checked or
        ''' added here.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                       ByRef lObjExcelConnections As List(Of MibeVik.CExcelConnection))

            On Error GoTo ErrorHandler

            mobjProject = objProject
            lstExcelConnections = lObjExcelConnections

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Add the connections to the collection in the project
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            On Error GoTo ErrorHandler

            ' Cleared first so that, after an Execute–Undo–Execute sequence, the list reflects
            ' only the latest run and Undo does not delete entries twice.
            mlstAddedExcelConnections.Clear()
            For Each ExcelConnection In lstExcelConnections
                ' The result of GetNextAvailableLetter for the connection's letter decides whether
                ' that connection is added. Option Strict Off lets that result be used directly as
                ' the condition. Entries for which it is False are skipped and not recorded, so
                ' Undo will not delete them.
                If mobjProject.ExcelConnections.GetNextAvailableLetter(ExcelConnection.Letter) Then
                    mobjProject.ExcelConnections.AddExcelConnectionByObject(ExcelConnection)
                    mlstAddedExcelConnections.Add(ExcelConnection)
                End If
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Remove the connections from the collection in the project
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            On Error GoTo ErrorHandler

            ' Deletes by the letter of each connection Execute added, in list order.
            For Each ExcelConnection In mlstAddedExcelConnections
                mobjProject.ExcelConnections.DeleteExcelConnection(ExcelConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            ' Returns the Excel connection view for display after the operation.
            GetView = genmViewCenterView.genmViewExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            ' Lists every entry in the caller's list, including those the last Execute skipped.
            ' This can differ from the entries Undo removes.
            For Each Connection In lstExcelConnections
                lstSelection.Add(Connection.Letter)
            Next

            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next
        End Function

    End Class

    ''' <summary>
    ''' Class representing the editing of an Excel Connection
    ''' </summary>
    Friend Class CExcel_EditConnection
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose ExcelConnections collection Execute and Undo update.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' The mxxOld fields hold what Undo restores and the mxxNew fields hold what Execute
        ''' applies. None of them changes after construction.
        ''' </summary>
        Private mstrOldLetter As String
        Private mstrOldWorkbookName As String
        Private mstrOldNote As String
        Private mstrNewLetter As String
        Private mstrNewWorkbookName As String
        Private mstrNewNote As String
        ''' <summary>
        ''' Connection found by the old letter at construction. It serves as the guard in Execute
        ''' and Undo and as the source of GetSelection's letter. It is replaced after each update by
        ''' a lookup under the letter just set.
        ''' </summary>
        Private mobjExcelConnection As MibeVik.CExcelConnection

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemEditExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Records the original letter, workbook name and note before anything changes, then stores
        ''' the requested values.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject,
                       ByVal strLetter As String,
                       ByVal strNewLetter As String,
                       ByVal strNewWorkbookName As String,
                       ByVal strNewNote As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject

            'Get the original
            mobjExcelConnection = mobjProject.ExcelConnections.GetConnectionFromLetter(strLetter)

            'Save relevant items of the original
            With mobjExcelConnection
                ' If strLetter matches no connection, the reads of WorkbookName and Note fail and
                ' are logged, and those old fields stay Nothing. mobjExcelConnection stays
                ' Nothing, so Execute and Undo skip their work.
                mstrOldLetter = strLetter
                mstrOldWorkbookName = .WorkbookName
                mstrOldNote = .Note
            End With

            'Save the new items
            mstrNewLetter = strNewLetter
            mstrNewWorkbookName = strNewWorkbookName
            mstrNewNote = strNewNote

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Update the connection
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            ' Updates the connection from the old letter to the new letter, workbook and note,
            ' then looks it up again under the new letter. For example, old "B" and new "D": the
            ' connection changes under "B", and GetSelection then returns ["D"].
            On Error GoTo ErrorHandler

            'If the original exists
            If mobjExcelConnection IsNot Nothing Then

                'Update the connection
                mobjProject.ExcelConnections.UpdateExcelConnection(mstrOldLetter,
                                                                   mstrNewLetter,
                                                                   mstrNewWorkbookName,
                                                                   mstrNewNote,
                                                                   True)

                'Get the new letter
                mobjExcelConnection = mobjProject.ExcelConnections.GetConnectionFromLetter(mstrNewLetter)

            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Update back to the original
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo

            ' Reverses Execute by updating the connection under the new letter back to the old
            ' letter, workbook and note, then looks it up again under the old letter. In the
            ' example above, "D" becomes "B" again.
            On Error GoTo ErrorHandler

            'If the original exists
            If mobjExcelConnection IsNot Nothing Then

                'Update the connection
                mobjProject.ExcelConnections.UpdateExcelConnection(mstrNewLetter,
                                                                   mstrOldLetter,
                                                                   mstrOldWorkbookName,
                                                                   mstrOldNote,
                                                                   True)

                'Get the old letter
                mobjExcelConnection = mobjProject.ExcelConnections.GetConnectionFromLetter(mstrOldLetter)

            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns the Excel connection view for display after an edit, Undo or redo.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            GetView = genmViewCenterView.genmViewExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            ' If the last lookup gave Nothing, reading Letter fails. The handler resumes at the
            ' assignment below and returns an empty list.
            lstSelection.Add(mobjExcelConnection.Letter)
            GetSelection = lstSelection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Class representing the deletion of an Excel Connection
    ''' </summary>
    Partial Friend Class CExcel_DeleteConnection
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose ExcelConnections collection Execute removes from.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Connection objects resolved at construction. Execute deletes by each object's letter as
        ''' it stands when Execute runs.
        ''' </summary>
        Private lstExcelConnections As List(Of MibeVik.CExcelConnection)

        ''' <summary>
        ''' Returns the undo item kind for an Excel connection deletion.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            ItemType = genmUndoItemType.ciUndoItemDeleteExcelConnection
            Exit Function
            On Error Resume Next
            Exit Function

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Function

        ''' <summary>
        ''' Resolves each letter to its connection object now, in order. Deletion is then tied to
        ''' the objects, not to the letters passed in.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, lstConnectionLetters As List(Of String))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            lstExcelConnections = New List(Of MibeVik.CExcelConnection)

            For Each strLetter In lstConnectionLetters
                lstExcelConnections.Add(objProject.ExcelConnections.GetConnectionFromLetter(strLetter))
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Single-letter form of the list constructor: it looks up one connection and stores it.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strLetter As String)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            lstExcelConnections = New List(Of MibeVik.CExcelConnection)
            lstExcelConnections.Add(objProject.ExcelConnections.GetConnectionFromLetter(strLetter))

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Stores the given connection object as the only entry, without a lookup.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal objConnection As MibeVik.CExcelConnection)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            lstExcelConnections = New List(Of MibeVik.CExcelConnection)
            lstExcelConnections.Add(objConnection)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

        ''' <summary>
        ''' Remove the connection from the collection in the project
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute

            ' Deletes each captured connection by its current letter, in list order. An entry that
            ' fails is logged and the loop goes on with the rest.
            On Error GoTo ErrorHandler

            For Each ExcelConnection In lstExcelConnections
                mobjProject.ExcelConnections.DeleteExcelConnection(ExcelConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub

ErrorHandler:
            Dim intErrNbr As Integer = Err.Number
            Dim strError As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod, intErrNbr, strError)
            Resume Next

        End Sub

    End Class

#End Region

#End Region

End Class
