' Copies the selected credentials, connections, lookup lists, file templates, tasks and variables
' from one project into another as an undoable command, and deletes them from the target again on
' undo. Execute and Undo both walk mobjImportInfo, where each view key holds a list of item keys
' and a matching list of selection flags, and they act only on flagged items. In linked mode each
' copy is marked with LinkedToProject and mstrLinkedProjectName, and Undo deletes a target item
' only when its link name equals the source project's name plus ".rpa". In plain mode Undo takes
' the key to delete from the matching item in the source project. Both methods log failures
' through MyPrintErr, carry on with the next statement, and restore the saved cursor before they
' return.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Forms
Imports FOXCore.modCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXEncrypt.modEncrypt
Imports Newtonsoft.Json
Imports System.Linq

Partial Public Class CCommand
	Implements IDisposable

	''' <summary>
	''' Callback signatures for telling the UI about changes. Their list arguments match what
	''' IActionCommand and IViewsCommand return: action indexes to select in a task, and item keys
	''' to select in a center view.
	''' </summary>
	Public Delegate Sub EnableRedoButtonEventHandler(ByVal blnEnabled As Boolean)
	Public Delegate Sub EnableUndoButtonEventHandler(ByVal blnEnabled As Boolean)
	Public Delegate Sub ActionsInTaskModifiedEventHandler(ByVal strTaskGUID As String, ByVal lstActionIndexesToBeSelected As List(Of Integer))
	Public Delegate Sub ItemsViewModifiedEventHandler(ByVal venmModifiedView As genmViewCenterView, ByVal lstViewIndexesModified As List(Of String))
	Public Delegate Sub ProjectPanelModifiedEventHandler(ByVal strResult As String)

	''' <summary>
	''' Base contract for every command. Undo is the inverse of Execute, and ItemType reports the
	''' genmUndoItemType of the command.
	''' </summary>
	Public Interface ICommand
		Sub Execute()
		Sub Undo()
		Function ItemType() As genmUndoItemType
	End Interface
	''' <summary>
	''' The sub-interfaces expose what a caller needs once a command has run: result text for the
	''' project panel, the task and action indexes to reselect, the view and item keys to reselect,
	''' or the affected project.
	''' </summary>
	Friend Interface IProjectPanelCommand
		Inherits ICommand
		Function GetResult() As String
	End Interface
	Friend Interface IActionCommand
		Inherits ICommand
		Function GetTask() As CTask
		Function GetActionSelection() As List(Of Integer)
	End Interface
	Friend Interface IViewsCommand
		Inherits ICommand
		Function GetView() As genmViewCenterView
		Function GetSelection() As List(Of String)
	End Interface
	Friend Interface IProjectCommand
		Inherits ICommand
		Function GetProject() As CProject
	End Interface
	''' <summary>
	''' Adds no members to ICommand. It only marks import commands such as CProjectImport.
	''' </summary>
	Friend Interface IImportCommand
		Inherits ICommand
	End Interface
	Partial Public Class CProjectImport
		Implements IImportCommand

		''' <summary>
		''' Copies each flagged item from mobjFromProject into mobjToProject. Each item type is
		''' looked up by its key, copied into a new object, marked as linked if needed, and added
		''' through the collection's own Add method. The order follows mobjImportInfo, and items are
		''' copied one by one, so an error on one item skips only the failing statement and not the
		''' rest of the import.
		''' </summary>
		Friend Sub Execute() Implements ICommand.Execute
			Dim objSave As Cursor
			Dim intErrNum As Integer
			Dim strErrDesc As String

			' Kept so the cursor can be put back at the end, however the loop finishes.
			objSave = Cursor.Current

			On Error GoTo ERROR_HANDLER

			Cursor.Current = Cursors.WaitCursor

			' Each entry maps a genmViewCenterView to a pair of lists. Item1 holds the item keys
			' and Item2 holds a Boolean for each key at the same index. The loop bound comes from
			' Item1, so Item2 must be at least as long as Item1.
			For Each entry In mobjImportInfo
				For i As Integer = 0 To entry.Value.Item1.Count - 1
					' Unflagged keys are left alone. For example, Item1 = {"A","B"} with Item2 =
					' {True, False} imports only "A".
					If entry.Value.Item2(i) Then
						Dim item = entry.Value.Item1(i)
						Select Case entry.Key
							Case genmViewCenterView.genmvwCredentials
								' A linked import quietly skips names that no longer exist in the
								' source. A plain import does not check, so a missing name fails
								' on the lookup and goes to the error handler.
								If mblnLinkedProject AndAlso Not mobjFromProject.Credentials.ExistsByName(CType(item, String)) Then
									Continue For
								End If
								' Credentials are duplicated with Clone. The other item types
								' build a new object and fill it with their CopyFrom method.
								Dim objCredential = mobjFromProject.Credentials.CredentialByName(CType(item, String)).Clone()
								' The link name is stored on the copy so that Undo can later tell
								' items brought in from this project apart from items that were
								' already in the target.
								If mblnLinkedProject Then
									With objCredential
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.Credentials.AddCredentialByObject(objCredential)

							Case genmViewCenterView.genmvwEmailAccounts
								If mblnLinkedProject AndAlso Not mobjFromProject.EmailAccounts.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objEmailAccount = mobjFromProject.EmailAccounts.EmailAccount(CType(item, String))
								' A new target object is filled from the source account, so the
								' target collection gets its own instance and not the one held by
								' mobjFromProject.
								Dim objNewEmailAccount = New GalvaTor.CEmailAccount()
								objNewEmailAccount.CopyFromEmailAccountObject(objEmailAccount, False)
								If mblnLinkedProject Then
									With objNewEmailAccount
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.EmailAccounts.AddEmailAccountByObject(objNewEmailAccount, False, False)

							Case genmViewCenterView.genmvwEmulatorConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.EmulatorConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objEmulatorConnection = mobjFromProject.EmulatorConnections.EmulatorConnection(CType(item, String))
								Dim clnEmulatorConnection = New FOXTechHllapi.CEmulatorConnection()
								clnEmulatorConnection.CopyFromEmulatorConnectionObject(objEmulatorConnection)
								If mblnLinkedProject Then
									With clnEmulatorConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.EmulatorConnections.AddEmulatorConnectionByObject(clnEmulatorConnection)

							Case genmViewCenterView.genmvwExcelConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.ExcelConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objExcelConnection = mobjFromProject.ExcelConnections.ExcelConnection(CType(item, String))
								Dim clnExcelConnection = New MibeVik.CExcelConnection()
								clnExcelConnection.CopyFromExcelConnectionObject(objExcelConnection)
								If mblnLinkedProject Then
									With clnExcelConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.ExcelConnections.AddExcelConnectionByObject(clnExcelConnection)

							Case genmViewCenterView.genmvwFTPConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.FTPConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objFTPConnection = mobjFromProject.FTPConnections.FtpConnection(CType(item, String))
								Dim clnFTPConnection = New FOXTechFTP.CFtpConnection()
								clnFTPConnection.CopyFromFtpConnectionObject(objFTPConnection)
								If mblnLinkedProject Then
									With clnFTPConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.FTPConnections.AddFtpConnectionByObject(clnFTPConnection)

							Case genmViewCenterView.genmvwLookupLists
								If mblnLinkedProject AndAlso Not mobjFromProject.LookupLists.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objLookupList = mobjFromProject.LookupLists.LookupList(CType(item, String))
								Dim clnLookupList = New FOXCore.CLookupList()
								clnLookupList.CopyFromLookupList(objLookupList)
								If mblnLinkedProject Then
									With clnLookupList
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.LookupLists.AddLookupListByObject(clnLookupList, True)

							Case genmViewCenterView.genmvwFileTemplates
								' File templates are checked with ItemExistsByKey, not ItemExists
								' as the other collections are.
								If mblnLinkedProject AndAlso Not mobjFromProject.FileTemplates.ItemExistsByKey(CType(item, String)) Then
									Continue For
								End If
								Dim objTemplate = mobjFromProject.FileTemplates.FileTemplate(CType(item, String))
								Dim clnTemplate = New FOXCore.CFileTemplate()
								clnTemplate.CopyFromFileTemplate(objTemplate)
								If mblnLinkedProject Then
									With clnTemplate
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.FileTemplates.AddFileTemplateByObject(clnTemplate)

							Case genmViewCenterView.genmvwPdfConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.PdfConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objPdfConnection = mobjFromProject.PdfConnections.PdfConnection(CType(item, String))
								Dim clnPdfConnection = New FOXTechPDF.CPdfConnection()
								clnPdfConnection.CopyFromPdfConnectionObject(objPdfConnection)
								If mblnLinkedProject Then
									With clnPdfConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.PdfConnections.AddPdfConnectionByObject(clnPdfConnection)

							Case genmViewCenterView.genmvwNWCConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.NWCConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objNWCConnection = mobjFromProject.NWCConnections.NWCConnection(CType(item, String))
								Dim clnNWCConnection = New IxsaZo.CNWCConnection()
								clnNWCConnection.CopyFromNWCConnectionObject(objNWCConnection)
								If mblnLinkedProject Then
									With clnNWCConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.NWCConnections.AddNWCConnectionByObject(clnNWCConnection)

							Case genmViewCenterView.genmvwSlackConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.SlackConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objSlackConnection = mobjFromProject.SlackConnections.SlackConnection(CType(item, String))
								Dim clnSlackConnection = New FOXTechSlack.CSlackConnection()
								clnSlackConnection.CopyFromSlackConnectionObject(objSlackConnection)
								If mblnLinkedProject Then
									With clnSlackConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.SlackConnections.AddSlackConnectionByObject(clnSlackConnection)

							Case genmViewCenterView.genmvwSQLConnections
								If mblnLinkedProject AndAlso Not mobjFromProject.SQLConnections.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objSQLConnection = mobjFromProject.SQLConnections.SQLConnection(CType(item, String))
								Dim clnSQLConnection = New LandeZa.CSQLConnection()
								clnSQLConnection.CopyFromSQLConnectionObject(objSQLConnection)
								If mblnLinkedProject Then
									With clnSQLConnection
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								mobjToProject.SQLConnections.AddSQLConnectionByObject(clnSQLConnection)

							Case genmViewCenterView.genmvwTasksView
								If mblnLinkedProject AndAlso Not mobjFromProject.TaskExists(CType(item, String)) Then
									Continue For
								End If
								Dim objTask = mobjFromProject.Task(CType(item, String), Nothing)
								Dim clnTask As CTask = New CTask
								clnTask.CopyFromTask(objTask, True, True, True)

								' A task imported into a linked project is made an ordinary task.
								' A sub-task type becomes taskNormal, and the error, before and
								' after task flags are cleared, so the imported task does not take
								' over any of those roles in the target.
								If mblnLinkedProject Then
									With clnTask
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
									' Treat imported SubTaskLibrary action tasks as TaskLibrary tasks, in a linked project
									If clnTask.TaskType = genmTaskType.taskSub Then
										clnTask.TaskType = genmTaskType.taskNormal
									End If
									If clnTask.IsErrorTask Then
										clnTask.IsErrorTask = False
									End If
									If clnTask.IsBeforeTask Then
										clnTask.IsBeforeTask = False
									End If
									If clnTask.IsAfterTask Then
										clnTask.IsAfterTask = False
									End If
								End If
								' The task is added to the target before its actions are scanned,
								' so the target already holds it when the called tasks are added
								' after it.
								mobjToProject.AddTaskObj(clnTask, "", False, "", False)

								' Actions are numbered from 1. Each actCallTask action also pulls
								' its called task into the target, one level deep: tasks called
								' from those nested tasks are not followed. The nested copies are
								' added without the linked-project marking given to the selected
								' task.
								For intAction As Integer = 1 To clnTask.ActionCount
									' Also pull in the action tasks, if any, in action tasks
									If clnTask(intAction).ActionType = genmAction.actCallTask Then
										Dim objNestedTask As New CTask
										' The called task is found in the source project by the
										' GUID stored in the action's SEQGUID extended property.
										objNestedTask.CopyFromTask(mobjFromProject.TaskByGUID(CStr(clnTask(intAction).ExtProp.Value("SEQGUID")), Nothing), True, True, True)
										mobjToProject.AddTaskObj(objNestedTask, "", False, "", False)
									End If
								Next

							Case genmViewCenterView.genmvwVariables
								If mblnLinkedProject AndAlso Not mobjFromProject.Variables.ItemExists(CType(item, String)) Then
									Continue For
								End If
								Dim objVariable = mobjFromProject.Variables.VariableByName(CType(item, String))
								Dim clnVariable = New FOXCore.CVariable()
								' The source variable is given the source project's language
								' engine before Copy runs, so the copy is made with that engine
								' set. This assignment changes the source object itself.
								objVariable.LanguageEngine = mobjFromProject.LanguageEngine
								clnVariable.Copy(objVariable)
								If mblnLinkedProject Then
									With clnVariable
										.LinkedToProject = True
										.LinkedProject = mstrLinkedProjectName
									End With
								End If
								' The True flag is passed to AddVariableByObject here, just as it
								' is passed when a lookup list is added above.
								mobjToProject.Variables.AddVariableByObject(clnVariable, True)

						End Select
					End If
				Next
			Next

			' From here on any error is ignored, so restoring the cursor cannot send control back
			' to ERROR_HANDLER.
			On Error Resume Next
			Cursor.Current = objSave

			Exit Sub

' Logs the error with the method name, then resumes at the statement after the one that failed. A
' bad item is reported, and the loop goes on with the next flagged item.
ERROR_HANDLER:
			intErrNum = Err.Number
			strErrDesc = Err.Description
			MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
			Resume Next

		End Sub
		''' <summary>
		''' Removes the flagged items from mobjToProject in the same order Execute added them. In
		''' linked mode a target item is deleted only when it still carries this source's link name,
		''' so an item the target owns under the same key survives the undo. In plain mode the key
		''' passed to the delete method comes from the source project's matching item (its Letter,
		''' Name, GUID or TaskName), not from the stored key itself.
		''' </summary>
		Friend Sub Undo() Implements ICommand.Undo
			Dim objSave As Cursor
			Dim intErrNum As Integer
			Dim strErrDesc As String

			' Saved so that the wait cursor set below can be undone on exit.
			objSave = Cursor.Current

			On Error GoTo ERROR_HANDLER

			Cursor.Current = Cursors.WaitCursor

			' Goes over the same key and flag lists as Execute, so only items that Execute copied
			' are considered.
			For Each entry In mobjImportInfo
				For i As Integer = 0 To entry.Value.Item1.Count - 1
					If entry.Value.Item2(i) Then
						Dim item = entry.Value.Item1(i)
						Select Case entry.Key
							Case genmViewCenterView.genmvwEmailAccounts
								If mblnLinkedProject Then
									Dim objEmailAccount = mobjToProject.EmailAccounts.EmailAccount(CType(item, String))
									' The stored link name must equal the source project name
									' followed by ".rpa". For example, a source project named
									' "Billing" matches only items whose LinkedProject is
									' "Billing.rpa". An item that is not linked, or is linked to a
									' different name, stays in the target.
									If objEmailAccount.LinkedToProject AndAlso objEmailAccount.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.EmailAccounts.DeleteEmailAccount(CType(item, String))
									End If
								Else
									' Email accounts are deleted by the stored key in both modes.
									' The other types use the source item's identifier when not
									' linked.
									mobjToProject.EmailAccounts.DeleteEmailAccount(CType(item, String))
								End If
							Case genmViewCenterView.genmvwEmulatorConnections
								If mblnLinkedProject Then
									Dim objConn = mobjToProject.EmulatorConnections.EmulatorConnection(CType(item, String))
									If objConn.LinkedToProject AndAlso objConn.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.EmulatorConnections.DeleteEmulatorConnection(CType(item, String))
									End If
								Else
									' The connection is looked up in the source by the stored key,
									' and its Letter is then used as the key to delete from the
									' target.
									mobjToProject.EmulatorConnections.DeleteEmulatorConnection(mobjFromProject.EmulatorConnections.EmulatorConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwExcelConnections
								If mblnLinkedProject Then
									Dim objConn = mobjToProject.ExcelConnections.ExcelConnection(CType(item, String))
									If objConn.LinkedToProject AndAlso objConn.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.ExcelConnections.DeleteExcelConnection(CType(item, String))
									End If
								Else
									mobjToProject.ExcelConnections.DeleteExcelConnection(mobjFromProject.ExcelConnections.ExcelConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwFTPConnections
								If mblnLinkedProject Then
									Dim objConn = mobjToProject.FTPConnections.FtpConnection(CType(item, String))
									If objConn.LinkedToProject AndAlso objConn.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.FTPConnections.DeleteFtpConnection(CType(item, String))
									End If
								Else
									mobjToProject.FTPConnections.DeleteFtpConnection(mobjFromProject.FTPConnections.FtpConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwLookupLists
								If mblnLinkedProject Then
									Dim objLookupList = mobjToProject.LookupLists.LookupList(CType(item, String))
									If objLookupList.LinkedToProject AndAlso objLookupList.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.LookupLists.DeleteLookupList(CType(item, String), True)
									End If
								Else
									mobjToProject.LookupLists.DeleteLookupList(mobjFromProject.LookupLists.LookupList(CType(item, String)).Name, True)
								End If
							Case genmViewCenterView.genmvwFileTemplates
								If mblnLinkedProject Then
									Dim objFileTemplate = mobjToProject.FileTemplates.FileTemplate(CType(item, String))
									If objFileTemplate.LinkedToProject AndAlso objFileTemplate.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.FileTemplates.DeleteFileTemplate(CType(item, String))
									End If
								Else
									mobjToProject.FileTemplates.DeleteFileTemplate(mobjFromProject.FileTemplates.FileTemplate(CType(item, String)).Name)
								End If
							Case genmViewCenterView.genmvwCredentials
								If mblnLinkedProject Then
									Dim objCredential = mobjToProject.Credentials.CredentialByName(CType(item, String))
									If objCredential.LinkedToProject AndAlso objCredential.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										' Credentials are deleted by GUID. In linked mode the GUID
										' is read from the target's credential, and otherwise it
										' is read from the source's credential.
										mobjToProject.Credentials.DeleteCredential(mobjToProject.Credentials.CredentialByName(CType(item, String)).GUID)
									End If
								Else
									mobjToProject.Credentials.DeleteCredential(mobjFromProject.Credentials.CredentialByName(CType(item, String)).GUID)
								End If
							Case genmViewCenterView.genmvwPdfConnections
								If mblnLinkedProject Then
									Dim objPdfConnection = mobjToProject.PdfConnections.PdfConnection(CType(item, String))
									If objPdfConnection.LinkedToProject AndAlso objPdfConnection.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.PdfConnections.DeletePDFConnection(CType(item, String))
									End If
								Else
									mobjToProject.PdfConnections.DeletePDFConnection(mobjFromProject.PdfConnections.PdfConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwSlackConnections
								If mblnLinkedProject Then
									Dim objSlackConnection = mobjToProject.SlackConnections.SlackConnection(CType(item, String))
									If objSlackConnection.LinkedToProject AndAlso objSlackConnection.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.SlackConnections.DeleteSlackConnection(CType(item, String))
									End If
								Else
									mobjToProject.SlackConnections.DeleteSlackConnection(mobjFromProject.SlackConnections.SlackConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwSQLConnections
								If mblnLinkedProject Then
									Dim objSQLConnection = mobjToProject.SQLConnections.SQLConnection(CType(item, String))
									If objSQLConnection.LinkedToProject AndAlso objSQLConnection.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.SQLConnections.DeleteSQLConnection(CType(item, String))
									End If
								Else
									mobjToProject.SQLConnections.DeleteSQLConnection(mobjFromProject.SQLConnections.SQLConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwNWCConnections
								If mblnLinkedProject Then
									Dim objNWCConnection = mobjToProject.NWCConnections.NWCConnection(CType(item, String))
									If objNWCConnection.LinkedToProject AndAlso objNWCConnection.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.NWCConnections.DeleteNWCConnection(CType(item, String))
									End If
								Else
									mobjToProject.NWCConnections.DeleteNWCConnection(mobjFromProject.NWCConnections.NWCConnection(CType(item, String)).Letter)
								End If
							Case genmViewCenterView.genmvwTasksView
								If mblnLinkedProject Then
									Dim objTask = mobjToProject.Task(CType(item, String), Nothing)
									If objTask.LinkedToProject AndAlso objTask.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										' The target task is deleted by the stored key. Nested
										' tasks that Execute pulled in through call actions are
										' not part of mobjImportInfo, so this loop does not visit
										' them.
										mobjToProject.DeleteTask(CType(item, String), False, False)
									End If
								Else
									' In plain mode the task's name is read from the source
									' project and used to delete the task from the target.
									mobjToProject.DeleteTask(mobjFromProject.Task(CType(item, String), Nothing).TaskName, False, False)
								End If
							Case genmViewCenterView.genmvwVariables
								If mblnLinkedProject Then
									Dim objVariable = mobjToProject.Variables.Variable(CType(item, String))
									If objVariable.LinkedToProject AndAlso objVariable.LinkedProject = mobjFromProject.ProjectName & ".rpa" Then
										mobjToProject.Variables.DeleteVariable(CType(item, String), True)
									End If
								Else
									mobjToProject.Variables.DeleteVariable(mobjFromProject.Variables.Variable(CType(item, String)).Name, True)
								End If
						End Select
					End If
				Next
			Next

			' Removing a task can leave the target with no current task. The startup task is then
			' made current, so the project still has a selected task after the undo.
			If mobjToProject.CurrentTask Is Nothing Then
				mobjToProject.SetCurrentTask(mobjToProject.StartupTask.TaskName, False, False)
			End If

			' Cleanup runs with errors ignored, so a failure in GC.Collect or in restoring the
			' cursor cannot go back into the handler.
			On Error Resume Next
			' Forces a collection once the deleted objects are no longer referenced by the target
			' project.
			GC.Collect()
			Cursor.Current = objSave

			Exit Sub

' Same handling as in Execute: the error is logged and Undo resumes at the next statement, so
' later items are still removed.
ERROR_HANDLER:
			intErrNum = Err.Number
			strErrDesc = Err.Description
			MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
			Resume Next

		End Sub

	End Class
	''' <summary>
	''' Bookkeeping for one action: its GUID, the GUID of its task, the GUID of a paired action, its
	''' index, whether a temporary connection was set up, and a CTask reference for a mouse
	''' sequence.
	''' </summary>
	Structure structActionInfo
		Dim strActionGUID As String
		Dim strTaskGUID As String
		Dim strPairedActionGUID As String
		Dim intIndex As Integer
		Dim blnInitializedTempConnection As Boolean
		Dim objMouseSequenceTask As CTask
	End Structure

End Class
