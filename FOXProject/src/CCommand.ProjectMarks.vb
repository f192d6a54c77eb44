' Undoable editor commands that change marks and settings on a project's actions and can put them
' back. Each command saves what Undo needs before it changes anything. The SQL connection quick
' edit saves each changed action's old SQL_LETTER during Execute. The clear-all commands list the
' bookmarked or breakpointed actions, by task and action GUID, in their constructors. The
' ignore-breakpoints command works out its target flag in its constructor. ItemType gives each
' command its genmUndoItemType value, and every method logs runtime errors through MyPrintErr and
' goes on.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports FOXConstants
Imports FOXCore
Imports FOXDiag
Imports FOXEncryption
Imports FOXEnum
Imports FOXTimer
Imports FOXWin32
Imports Newtonsoft.Json
Imports System.Reflection
Imports FOXLanguage
Imports FOXClientLicense
Imports FOXEncrypt
Imports FOXTech.UIA
Imports System.Windows.Automation
Imports FOXTech.Browser
Imports FOXCollection
Imports IxsaZo
Imports LandeZa

Partial Public Class CCommand
	Implements IDisposable

#Region "The command classes"

	Partial Friend Class CSlack_QuickEditConnection
		Implements IActionCommand

#Region "Member Attributes"

#End Region

#Region "CCommand.CSlack_QuickEditConnection - Method"

		''' <summary>
		''' Writes back each saved SLACK_LETTER value, keyed by action index, so only actions listed
		''' in mdicOriginalSlackConnectionID are touched.
		''' </summary>
		Friend Sub Undo() Implements ICommand.Undo
			On Error GoTo Procedure_Error
			For Each kvpOriginal As KeyValuePair(Of Integer, String) In mdicOriginalSlackConnectionID
				mobjTask(kvpOriginal.Key).ExtProp.SetValue("SLACK_LETTER", kvpOriginal.Value, True)
			Next
			On Error Resume Next
			Exit Sub
Procedure_Error:
			' Err is copied into locals and logged, then Resume Next goes to the statement after
			' the one that failed. Inside a loop, the remaining entries are still processed rather
			' than the method exiting.
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class

	''' <summary>
	''' Sets the SQL_LETTER extended property of chosen SQL actions in one task to a single new
	''' value, and restores each changed action's old value on Undo.
	''' </summary>
	Friend Class CSQLConnection_QuickEdit
		Implements IActionCommand

#Region "Member Attributes"

		Private mobjProject As CProject
		Private mobjTask As CTask
		''' <summary>
		''' Positions in mobjTask that the edit may change; the list is stored as a reference, not
		''' copied, so later changes by the caller are seen by Execute.
		''' </summary>
		Private mlstActionIndexes As List(Of Integer)
		''' <summary>
		''' The value Execute writes; it comes from the constructor's strNewLetter argument.
		''' </summary>
		Private mstrNewSQLConnectionID As String = String.Empty
		''' <summary>
		''' Maps action index to its SQL_LETTER before the last Execute. It holds only actions whose
		''' value really changed, so Undo leaves the others alone.
		''' </summary>
		Private mdicOriginalSQLConnectionID As Dictionary(Of Integer, String)
		''' <summary>
		''' Indexes changed by the last Execute; GetSelection hands this list out.
		''' </summary>
		Private mlstActionIndexesToBeSelected As List(Of Integer)

#End Region

#Region "Properties"

		Friend Function ItemType() As FOXEnum.genmUndoItemType Implements ICommand.ItemType
			On Error GoTo Procedure_Error
			ItemType = genmUndoItemType.genuitSQLConnectionQuickEdit
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

#End Region

#Region "CCommand.CSQLConnection_QuickEdit - Method"

		''' <summary>
		''' Only stores its arguments; no action is read or changed until Execute.
		''' </summary>
		Friend Sub New(ByVal objProject As CProject, ByVal strNewLetter As String, ByVal lstActionIndexes As List(Of Integer), ByVal objTask As CTask)
			On Error GoTo Procedure_Error
			mobjProject = objProject
			mobjTask = objTask
			mlstActionIndexes = lstActionIndexes
			mstrNewSQLConnectionID = strNewLetter
			mlstActionIndexesToBeSelected = New List(Of Integer)
			mdicOriginalSQLConnectionID = New Dictionary(Of Integer, String)
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		''' <summary>
		''' Returns the live list, not a copy. It is empty until Execute runs and is cleared again
		''' at the start of each Execute.
		''' </summary>
		Friend Function GetSelection() As List(Of Integer) Implements IActionCommand.GetActionSelection
			On Error GoTo Procedure_Error
			GetSelection = mlstActionIndexesToBeSelected
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

		Friend Function GetTask() As CTask Implements IActionCommand.GetTask
			On Error GoTo Procedure_Error
			GetTask = mobjTask
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

		''' <summary>
		''' Example: indexes {2,5,7}, new value "B". Action 2 is SQL with "A", so 2-&gt;"A" is
		''' saved, set to "B" and selected. Action 5 is SQL but already "B", so it is skipped.
		''' Action 7 is not SQL, so it is skipped. The result is dictionary {2:"A"} and selection
		''' {2}.
		''' </summary>
		Friend Sub Execute() Implements ICommand.Execute
			Dim strLetter As String = String.Empty
			Dim objAction As CAction = Nothing
			On Error GoTo Procedure_Error
			' Both collections are reset so a repeated Execute, for example a redo after Undo,
			' saves fresh old values instead of adding to the last run's.
			mdicOriginalSQLConnectionID.Clear()
			mlstActionIndexesToBeSelected.Clear()
			' If an index appears twice, the first pass sets it to the new value and the second
			' sees no difference and skips it, so Dictionary.Add never meets a duplicate key.
			For Each intIndex As Integer In mlstActionIndexes
				objAction = mobjTask(intIndex)
				' Actions of any other technology are left as they are and are not selected.
				If objAction.TargetTechnology = genmTechnology.gentSQL Then
					strLetter = CStr(objAction.ExtProp.Value("SQL_LETTER"))
					If strLetter <> mstrNewSQLConnectionID Then
						' Saving the old value must come before SetValue below; otherwise Undo
						' would restore the new value.
						mdicOriginalSQLConnectionID.Add(intIndex, CStr(objAction.ExtProp.Value("SQL_LETTER")))
						objAction.ExtProp.SetValue("SQL_LETTER", mstrNewSQLConnectionID, True)
						mlstActionIndexesToBeSelected.Add(intIndex)
					End If
				End If
			Next
			On Error Resume Next
			objAction = Nothing
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		''' <summary>
		''' Only indexes saved by the last Execute are restored; Undo before any Execute finds an
		''' empty dictionary and does nothing.
		''' </summary>
		Friend Sub Undo() Implements ICommand.Undo
			On Error GoTo Procedure_Error
			For Each kvpOriginal As KeyValuePair(Of Integer, String) In mdicOriginalSQLConnectionID
				mobjTask(kvpOriginal.Key).ExtProp.SetValue("SQL_LETTER", kvpOriginal.Value, True)
			Next
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class

	''' <summary>
	''' Clears every bookmark in the project's system task group and, on Undo, turns back on the
	''' bookmarks that were set when the command was built.
	''' </summary>
	Friend Class CClearAllBookmarksCommand
		Implements IProjectCommand

#Region "Member Attributes"

		Private mobjProject As CProject
		''' <summary>
		''' One entry per action that was bookmarked at construction, holding its task GUID, action
		''' GUID and position.
		''' </summary>
		Private mlstActionInfo As List(Of structActionInfo)

#End Region

#Region "Properties"

		Friend Function GetProject() As CProject Implements IProjectCommand.GetProject
			On Error GoTo Procedure_Error
			GetProject = mobjProject
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

		Friend Function ItemType() As FOXEnum.genmUndoItemType Implements ICommand.ItemType
			On Error GoTo Procedure_Error
			ItemType = genmUndoItemType.genuitClearAllBookmarks
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

#End Region

#Region "CCommand.CClearAllBookmarksCommand - Method"

		''' <summary>
		''' The snapshot is taken here, not in Execute, so Undo restores exactly the bookmarks that
		''' existed when this object was created.
		''' </summary>
		Friend Sub New(ByVal objProject As CProject)
			On Error GoTo Procedure_Error
			mlstActionInfo = New List(Of structActionInfo)
			mobjProject = objProject
			Dim objAction As CAction
			Dim udtActionInfo As structActionInfo
			For Each objTask As CTask In mobjProject.SystemTaskGroup.Tasks
				' Actions are read by task position from 1 to ActionCount.
				For intIndex As Integer = 1 To objTask.ActionCount
					objAction = objTask(intIndex)
					If objAction.Bookmarked Then
						udtActionInfo = New structActionInfo
						udtActionInfo.strActionGUID = objAction.GUID
						udtActionInfo.strTaskGUID = objTask.TaskGUID
						udtActionInfo.intIndex = intIndex
						mlstActionInfo.Add(udtActionInfo)
					End If
				Next
			Next
			On Error Resume Next
			objAction = Nothing
			udtActionInfo = Nothing
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		Friend Sub Execute() Implements ICommand.Execute
			On Error GoTo Procedure_Error
			' Clearing is left to the task collection as a whole; this command only supplies the
			' saved list for Undo.
			mobjProject.SystemTaskGroup.Tasks.ClearAllBookmarks()
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		Friend Sub Undo() Implements ICommand.Undo
			On Error GoTo Procedure_Error
			' Each action is found again by task GUID and then action GUID, not by stored
			' position, so moving actions between Execute and Undo does not stop the restore. If a
			' lookup fails with an error, it is logged and the loop goes on with the next entry.
			For Each udtActionInfo As structActionInfo In mlstActionInfo
				mobjProject.SystemTaskGroup.Tasks.TaskByGUID(udtActionInfo.strTaskGUID).ActionByGUID(udtActionInfo.strActionGUID).Bookmarked = True
			Next
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class

	''' <summary>
	''' Same pattern as the bookmark command, applied to breakpoints: a snapshot of breakpointed
	''' actions in the constructor, a bulk clear in Execute, and a per-GUID restore in Undo.
	''' </summary>
	Friend Class CClearAllBreakpointsCommand
		Implements IProjectCommand

#Region "Member Attributes"

		Private mobjProject As CProject
		Private mlstActionInfo As List(Of structActionInfo)

#End Region

#Region "Properties"

		Friend Function GetProject() As CProject Implements IProjectCommand.GetProject
			On Error GoTo Procedure_Error
			GetProject = mobjProject
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

		Friend Function ItemType() As FOXEnum.genmUndoItemType Implements ICommand.ItemType
			On Error GoTo Procedure_Error
			ItemType = genmUndoItemType.genuitClearAllBreakpoints
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

#End Region

#Region "CCommand.CClearAllBreakpointsCommand - Method"

		''' <summary>
		''' Lists every action that has a breakpoint when the command is created; only these are
		''' switched back on by Undo.
		''' </summary>
		Friend Sub New(ByVal objProject As CProject)
			On Error GoTo Procedure_Error
			mlstActionInfo = New List(Of structActionInfo)
			mobjProject = objProject
			Dim objAction As CAction
			Dim udtActionInfo As structActionInfo
			For Each objTask As CTask In mobjProject.SystemTaskGroup.Tasks
				For intIndex As Integer = 1 To objTask.ActionCount
					objAction = objTask(intIndex)
					If objAction.Breakpoint Then
						udtActionInfo = New structActionInfo
						udtActionInfo.strActionGUID = objAction.GUID
						udtActionInfo.strTaskGUID = objTask.TaskGUID
						udtActionInfo.intIndex = intIndex
						mlstActionInfo.Add(udtActionInfo)
					End If
				Next
			Next
			On Error Resume Next
			objAction = Nothing
			udtActionInfo = Nothing
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		''' <summary>
		''' Clears all breakpoints through the task collection.
		''' </summary>
		Friend Sub Execute() Implements ICommand.Execute
			On Error GoTo Procedure_Error
			mobjProject.SystemTaskGroup.Tasks.ClearAllBreakpoints()
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		''' <summary>
		''' Sets Breakpoint back to True for each saved action, found by GUID; actions that had no
		''' breakpoint at construction stay cleared.
		''' </summary>
		Friend Sub Undo() Implements ICommand.Undo
			On Error GoTo Procedure_Error
			For Each udtActionInfo As structActionInfo In mlstActionInfo
				mobjProject.SystemTaskGroup.Tasks.TaskByGUID(udtActionInfo.strTaskGUID).ActionByGUID(udtActionInfo.strActionGUID).Breakpoint = True
			Next
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class

	''' <summary>
	''' Flips the project's IgnoreBreakpoints run setting; Undo puts back the value it had when the
	''' command was built.
	''' </summary>
	Friend Class CIgnoreBreakpointsCommand
		Implements IProjectCommand

#Region "Member Attributes"

		Private mobjProject As CProject
		''' <summary>
		''' The value Execute writes: the opposite of the setting read in the constructor.
		''' </summary>
		Private mblnIgnore As Boolean

#End Region

#Region "Properties"

		Friend Function GetProject() As CProject Implements IProjectCommand.GetProject
			On Error GoTo Procedure_Error
			GetProject = mobjProject
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

		Friend Function ItemType() As FOXEnum.genmUndoItemType Implements ICommand.ItemType
			On Error GoTo Procedure_Error
			ItemType = genmUndoItemType.genuitIgnoreBreakpoints
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

#End Region

#Region "CCommand.CIgnoreBreakpointsCommand - Method"

		Friend Sub New(ByVal objProject As CProject)
			On Error GoTo Procedure_Error
			mobjProject = objProject
			' Example: if IgnoreBreakpoints is False now, mblnIgnore is True. Execute sets True
			' and Undo sets False. Because the target is fixed here, running Execute again writes
			' the same value instead of flipping again.
			mblnIgnore = Not objProject.RunSettings.IgnoreBreakpoints
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		Friend Sub Execute() Implements ICommand.Execute
			On Error GoTo Procedure_Error
			mobjProject.RunSettings.IgnoreBreakpoints = mblnIgnore
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

		Friend Sub Undo() Implements ICommand.Undo
			On Error GoTo Procedure_Error
			' Not mblnIgnore equals the setting read in the constructor, so Undo restores that
			' value whatever it was changed to in between.
			mobjProject.RunSettings.IgnoreBreakpoints = Not mblnIgnore
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class

	Partial Public Class CProjectImport
		Implements IImportCommand

#Region "Member Attributes"

		Private mobjFromProject As CProject
		Private mobjToProject As CProject
		''' <summary>
		''' Holds, for each genmViewCenterView, a pair of lists: a list of objects and a list of
		''' Booleans, as given by the caller.
		''' </summary>
		Private mobjImportInfo As Dictionary(Of FOXEnum.genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean)))
		''' <summary>
		''' Passed as an optional constructor argument that defaults to False.
		''' </summary>
		Private mblnLinkedProject As Boolean
		Private mstrLinkedProjectName As String

#End Region

#Region "Properties"

		Friend Function ItemType() As FOXEnum.genmUndoItemType Implements ICommand.ItemType
			On Error GoTo Procedure_Error
			ItemType = genmUndoItemType.genuitImport
			Exit Function
			On Error Resume Next
			Exit Function
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Function

#End Region

#Region "CCommand.CProjectImport - Method"

		''' <summary>
		''' The parameters are ByRef, but this constructor only reads them and never reassigns them,
		''' so the caller's variables stay the same.
		''' </summary>
		Sub New(ByRef objFromProject As CProject, ByRef objImportInfo As Dictionary(Of genmViewCenterView, Tuple(Of List(Of Object), List(Of Boolean))), ByRef objToProject As CProject, Optional ByVal blnLinkedProject As Boolean = False)
			On Error GoTo Procedure_Error
			mobjFromProject = objFromProject
			mobjImportInfo = objImportInfo
			mobjToProject = objToProject
			mblnLinkedProject = blnLinkedProject
			' Built from the source project's name with ".rpa" appended; for example, a project
			' named "Main" gives "Main.rpa".
			mstrLinkedProjectName = objFromProject.ProjectName & ".rpa"
			On Error Resume Next
			Exit Sub
Procedure_Error:
			Dim lngErrorNumber As Integer = Err.Number
			Dim strErrorDescription As String = Err.Description
			MyPrintErr(MethodBase.GetCurrentMethod(), lngErrorNumber, strErrorDescription)
			Resume Next
		End Sub

#End Region

	End Class


#End Region

End Class
