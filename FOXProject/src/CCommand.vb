Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Reflection
Imports FOXEnum
Imports FOXDiag
Imports FOXLanguage
Imports System.Windows.Forms
Imports FOXCore.modCoreConversion
Imports FOXConstants.modConstantConversion
Imports Newtonsoft.Json

Partial Public Class CCommand
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Caps the undo history. Execute trims the oldest entries once the count goes past this value.
    ''' </summary>
    Private Const mintMaxStackSize As Integer = 50
#End Region

#Region "Class Level (Diag) Variables"
    Private mobjDiag As CDiag

    Public Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set
            mobjDiag = Value
        End Set
    End Property
#End Region

#Region "Class Level Attributes"
    Private mobjUndoStack As Stack(Of ICommand)
    ''' <summary>
    ''' Returns the live stack, so callers see and can change the real history. ClearStacks replaces
    ''' the instance, so a reference taken earlier stops tracking the history.
    ''' </summary>
    Public ReadOnly Property UndoStack() As Stack(Of ICommand)
        Get
            Return mobjUndoStack
        End Get
    End Property

    Private mobjExecuteStack As Stack(Of ICommand)
    ''' <summary>
    ''' Returns a list copy, top first: index 0 is the next command Execute would run. Changes to
    ''' the list do not reach the stack.
    ''' </summary>
    Public ReadOnly Property ExecuteStack() As List(Of ICommand)
        Get
            Return mobjExecuteStack.ToList
        End Get
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised so the interface can match its undo and redo buttons to whether each stack holds
    ''' anything.
    ''' </summary>
    Public Event EnableUndoButton As EnableUndoButtonEventHandler
    Public Event EnableRedoButton As EnableRedoButtonEventHandler

    ''' <summary>
    ''' The selection is Nothing when these are raised for project and project panel commands.
    ''' </summary>
    Public Event ActionsInTaskModified As ActionsInTaskModifiedEventHandler
    Public Event ItemsViewModified As ItemsViewModifiedEventHandler
    Public Event ProjectPanelModified As ProjectPanelModifiedEventHandler
#End Region

#Region "Class Level Constructor & Destructor Code"
    Public Sub New()
        Try
            mobjUndoStack = New Stack(Of ICommand)
            mobjExecuteStack = New Stack(Of ICommand)
        Catch ex As Exception

        End Try
    End Sub

    Private mblnDisposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        On Error GoTo ErrorHandler
        ' Only the first call does the cleanup. Later calls skip it and just set the flag again.
        If Not Me.mblnDisposedValue Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
            If blnDisposing Then
                ' Explicitly called programmatically from .Dispose() method
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
            Else
                ' Called by Garbage Collection via Finalize() method
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
            End If
            mobjUndoStack.Clear()
            mobjExecuteStack.Clear()
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            ' Diag is dropped only after the exit trace, which still needs it.
            mobjDiag = Nothing
        End If
        Me.mblnDisposedValue = True
        On Error Resume Next
        Exit Sub
ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.genmTraceLineColor_Magenta) ' On Error: An unaccounted for error has occurred.
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Protected Overrides Sub Finalize()
        ' Do not change this code. Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Dispose(False)
        MyBase.Finalize()
    End Sub

    ' This code added by Visual Basic to correctly implement the Disposable Pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Public - Class Methods"
    ''' <summary>
    ''' Drops all undo and redo history and disables both buttons. New stack instances are created,
    ''' so stacks or lists handed out earlier no longer reflect the history.
    ''' </summary>
    Public Sub ClearStacks()
        On Error GoTo ErrorHandler

        mobjUndoStack.Clear()
        mobjUndoStack = New Stack(Of ICommand)
        RaiseEvent EnableUndoButton(False)

        mobjExecuteStack.Clear()
        mobjExecuteStack = New Stack(Of ICommand)
        RaiseEvent EnableRedoButton(False)

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
        Resume Next
    End Sub


    ''' <summary>
    ''' Runs the command on top of the execute stack. It serves both for new commands from
    ''' RunNewCommand and for redo after Undo. It does nothing when the stack is empty.
    ''' </summary>
    Public Sub Execute()
        On Error GoTo ErrorHandler

        If mobjExecuteStack.Count = 0 Then
            Exit Sub
        End If

        Dim objCurrentCommand As ICommand
        objCurrentCommand = mobjExecuteStack.Pop()

        ' Store cursor and invoke wait Cursor
        Dim objCursor As Cursor
        ' The cursor is saved here and restored after the command, so a long command shows the
        ' wait cursor.
        objCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        'Execute command, restore cursor == execute command should be in charge of resetting cursor
        On Error GoTo CommandError
        objCurrentCommand.Execute()
        On Error GoTo ErrorHandler
        Cursor.Current = objCursor

        'Empty portions of stack that box become too big
        If mobjUndoStack.Count > mintMaxStackSize Then
            ' The stack is reversed so the oldest entry is on top, entries are dropped until 49
            ' remain, and the rest are pushed back in their original order. Example: 51 entries
            ' lose the 2 oldest, and pushing the current command brings the count to 50.
            Dim objTempStack As New Stack(Of ICommand)
            Do While mobjUndoStack.Count > 0
                objTempStack.Push(mobjUndoStack.Pop)
            Loop
            Do While objTempStack.Count >= mintMaxStackSize
                objTempStack.Pop()
            Loop
            Do While objTempStack.Count > 0
                mobjUndoStack.Push(objTempStack.Pop)
            Loop
        End If

        'Undo stack processing
        mobjUndoStack.Push(objCurrentCommand)

        ' The push above makes the count at least one, so the undo button is always enabled here.
        If mobjUndoStack.Count >= 1 Then
            RaiseEvent EnableUndoButton(True)
        End If


        'Execute stack processing
        If mobjExecuteStack.Count <= 0 Then
            ' Redo is disabled only once the last undone command has been re-run. While entries
            ' remain, the button keeps its state.
            RaiseEvent EnableRedoButton(False)
        End If

        'Fire events
        RaiseEvents(objCurrentCommand)

        Exit Sub
CommandError:
        ' A command that raises gets the cursor restored and goes back on the execute stack; it is
        ' not pushed onto the undo stack.
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Cursor.Current = objCursor
        mobjExecuteStack.Push(objCurrentCommand)
        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
        Resume Next
    End Sub

    ''' <summary>
    ''' A command may implement several of these interfaces; each match raises its events, in this
    ''' order. IProjectPanelCommand also refreshes the task view and IImportCommand refreshes the
    ''' rules node view, both without a selection.
    ''' </summary>
    Public Sub RaiseEvents(ByVal objCurrentCommand As ICommand)
        On Error GoTo ErrorHandler

        If TypeOf (objCurrentCommand) Is IActionCommand Then
            ' Selected Action
            Dim objCurrentActionCommand As IActionCommand
            objCurrentActionCommand = CType(objCurrentCommand, IActionCommand)
            RaiseEvent ActionsInTaskModified(objCurrentActionCommand.GetTask.TaskGUID, objCurrentActionCommand.GetActionSelection)
        End If
        If TypeOf (objCurrentCommand) Is IViewsCommand Then
            Dim objViewsCommand As IViewsCommand
            objViewsCommand = CType(objCurrentCommand, IViewsCommand)
            RaiseEvent ItemsViewModified(objViewsCommand.GetView, objViewsCommand.GetSelection)
        End If
        If TypeOf (objCurrentCommand) Is IProjectPanelCommand Then
            Dim objProjectPanelCommand As IProjectPanelCommand = CType(objCurrentCommand, IProjectPanelCommand)
            RaiseEvent ProjectPanelModified(objProjectPanelCommand.GetResult())
            RaiseEvent ItemsViewModified(genmViewCenterView.genmViewCenterView_Task, Nothing)
        End If
        If TypeOf (objCurrentCommand) Is IProjectCommand Then
            Dim objProjectCommand As IProjectCommand = CType(objCurrentCommand, IProjectCommand)
            RaiseEvent ActionsInTaskModified(objProjectCommand.GetProject().CurrentTask.TaskGUID, Nothing)
        End If
        If TypeOf (objCurrentCommand) Is IImportCommand Then
            RaiseEvent ItemsViewModified(genmViewCenterView.genmViewCenterView_Rule_RulesNode, Nothing)
        End If

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
        Resume Next
    End Sub

    ''' <summary>
    ''' A new action discards the redo history first, so anything undone can no longer be redone.
    ''' The command then runs through Execute so it lands on the undo stack. A Nothing command is
    ''' ignored and leaves both stacks untouched.
    ''' </summary>
    Public Sub RunNewCommand(ByVal objNewCommand As ICommand)
        On Error GoTo ErrorHandler

        If objNewCommand Is Nothing Then Exit Sub

        'Clear execute stack
        mobjExecuteStack.Clear()
        mobjExecuteStack = New Stack(Of ICommand)

        'Add Command
        mobjExecuteStack.Push(objNewCommand)

        'Execute command
        Execute()
        ' Execute puts a command that raised back on the execute stack. A new command was never
        ' done, so it is not kept there for redo.
        If mobjExecuteStack.Count > 0 Then
            mobjExecuteStack.Clear()
            RaiseEvent EnableRedoButton(False)
        End If

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
        Resume Next
    End Sub

    ''' <summary>
    ''' Reverts the top undo command and moves it to the execute stack, so a following Execute
    ''' redoes it. It does nothing when there is no history.
    ''' </summary>
    Public Sub Undo()
        On Error GoTo ErrorHandler

        If mobjUndoStack.Count = 0 Then
            Exit Sub
        End If

        Dim objCurrentCommand As ICommand
        objCurrentCommand = mobjUndoStack.Pop()

        ' Store cursor and invoke wait Cursor
        Dim objCursor As Cursor
        objCursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()

        'Undo command
        On Error GoTo CommandError
        objCurrentCommand.Undo()
        On Error GoTo ErrorHandler

        Cursor.Current = objCursor

        'Push into execute stack
        mobjExecuteStack.Push(objCurrentCommand)

        'Undo stack processing
        If mobjExecuteStack.Count >= 1 Then
            RaiseEvent EnableRedoButton(True)
        End If


        'Execute stack processing
        If mobjUndoStack.Count <= 0 Then
            RaiseEvent EnableUndoButton(False)
        End If

        'Fire events
        RaiseEvents(objCurrentCommand)

        Exit Sub
CommandError:
        ' As in Execute, an error in the command's Undo restores the cursor and puts the command
        ' back on the undo stack instead of moving it to the execute stack.
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Cursor.Current = objCursor
        mobjUndoStack.Push(objCurrentCommand)
        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description) ' On Error: An unaccounted for error has occurred.
        Resume Next
    End Sub
#End Region

End Class
