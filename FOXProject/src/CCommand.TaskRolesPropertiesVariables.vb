' Holds undoable command objects for a project: assigning the after, before, error and startup
' task roles, editing project properties and the general notes, and adding one or several
' variables. Each constructor captures the values to restore from the project or its arguments,
' Execute applies the new state, and Undo puts the captured state back, so a command must be built
' before the project changes. The task-role commands also mark the project dirty and in need of
' publishing, and they record a task name that GetSelection reports alongside the view from
' GetView. Most methods share one handler that logs through MyPrintErr and resumes at the next
' statement, so a failing step never stops the steps after it.
Imports FOXProject.FOXCommandBuilder
Imports FOXTechVariableBuilder
Imports vb = Microsoft.VisualBasic.Strings
Imports VB6 = Microsoft.VisualBasic
Imports System.Reflection
Imports FOXClientLicense
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXClipboard
Imports FOXCore
Imports FOXConstants
Imports System.ComponentModel.Composition
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports FOXEncrypt
Imports FOXTechRMO
Imports FOXTechSlack
Imports FOXAutoFormatter

Partial Public Class CCommand
    Implements System.IDisposable
#Region "private classes for undo stack"
    Partial Friend Class CTasks_SetAfterTask
        Implements CCommand.IViewsCommand
#Region "constructor"

#End Region

        ''' <summary>
        ''' Applies the new after-task role, flags the project as dirty and needing publishing, and
        ''' remembers the new name so GetSelection points at the task just assigned. Because the
        ''' handler resumes at the next statement, a failure inside SetAfterTask is logged but both
        ''' flags are still set.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            Call mobjProject.SetAfterTask(mstrNewTaskName, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrNewTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

' Logs the method, error number and description, then Resume Next continues after the failing
' statement, so no error reaches the caller; the Exit above keeps the normal path out of this
' block.
ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Mirrors Execute using the previous after-task name, so the selection then follows the
        ''' restored task rather than the one Execute assigned.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            Call mobjProject.SetAfterTask(mstrOldTaskName, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrOldTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Every task-role command reports the project panel as the view to show after Execute or
        ''' Undo.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ProcError

            GetView = genmViewCenterView.genmViewCenterViewProjectPanel

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' A one-element list holding whichever name Execute or Undo last applied; before either
        ''' has run, the element is Nothing.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ProcError

            Return New List(Of String) From {mstrTaskToSelect}

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Same pattern as the after-task command, applied to the before-task role.
    ''' </summary>
    Friend Class CTasks_SetBeforeTask
        Implements CCommand.IViewsCommand
#Region "constuctor"
        Private mobjProject As CProject

        Private mstrOldTaskName As String
        Private mstrNewTaskName As String
        ''' <summary>
        ''' Set by Execute or Undo and read by GetSelection, so it always reflects the most recent
        ''' direction of the command.
        ''' </summary>
        Private mstrTaskToSelect As String

        ''' <summary>
        ''' Tags this entry on the undo stack as a before-task change.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeSetBeforeTask

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Must be constructed while the project still holds its current before-task, because that
        ''' is what Undo restores. If the project has no before-task, mstrOldTaskName stays Nothing
        ''' and Undo passes Nothing to SetBeforeTask.
        ''' </summary>
        Friend Sub New(ByRef objProject As CProject,
                ByVal strTaskName As String)

            On Error GoTo ProcError

            mobjProject = objProject

            If Not (objProject.BeforeTask Is Nothing) Then
                mstrOldTaskName = objProject.BeforeTask.TaskName
            End If

            mstrNewTaskName = strTaskName

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
#End Region

        ''' <summary>
        ''' Assigns the new before-task, then sets the dirty and publishing flags even if the
        ''' assignment logged an error.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            Call mobjProject.SetBeforeTask(mstrNewTaskName, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrNewTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reapplies the name captured at construction and moves the selection to it.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            Call mobjProject.SetBeforeTask(mstrOldTaskName, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrOldTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reports the project panel, matching the other task-role commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ProcError

            GetView = genmViewCenterView.genmViewCenterViewProjectPanel

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
        ''' <summary>
        ''' Returns the last name applied by Execute or Undo as the selection.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ProcError

            Return New List(Of String) From {mstrTaskToSelect}

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Same pattern for the error-task role; SetErrorTask takes an extra leading True argument that
    ''' the before and after setters do not, and Execute and Undo pass the same flags.
    ''' </summary>
    Friend Class CTasks_SetErrorTask
        Implements CCommand.IViewsCommand
#Region "constuctor"
        Private mobjProject As CProject

        Private mstrOldTaskName As String
        Private mstrNewTaskName As String
        Private mstrTaskToSelect As String

        ''' <summary>
        ''' Tags this entry on the undo stack as an error-task change.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeSetErrorTask

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Reads the current error task before anything changes; when the project has none, the old
        ''' name stays Nothing and that is what Undo later passes to SetErrorTask.
        ''' </summary>
        Friend Sub New(ByRef objProject As CProject,
                ByVal strTaskName As String)

            On Error GoTo ProcError

            mobjProject = objProject

            If Not (objProject.ErrorTask Is Nothing) Then
                mstrOldTaskName = objProject.ErrorTask.TaskName
            End If

            mstrNewTaskName = strTaskName

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
#End Region

        ''' <summary>
        ''' Assigns the new error task and flags the project as dirty and needing publishing.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            Call mobjProject.SetErrorTask(mstrNewTaskName, True, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrNewTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Restores the error task captured at construction and selects it.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            Call mobjProject.SetErrorTask(mstrOldTaskName, True, False, False, False, "")

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrOldTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reports the project panel as the view for this change.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ProcError

            GetView = genmViewCenterView.genmViewCenterViewProjectPanel

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the name from the most recent Execute or Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ProcError

            Return New List(Of String) From {mstrTaskToSelect}

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Startup-task command; besides the old startup name it remembers whether the new task was the
    ''' error task, so Undo can put that role back too.
    ''' </summary>
    Friend Class CTasks_SetStartupTask
        Implements CCommand.IViewsCommand
#Region "constuctor"
        Private mobjProject As CProject

        ''' <summary>
        ''' True only when the task being made the startup task was the project's error task at
        ''' construction time.
        ''' </summary>
        Private mblnNewIsErrorTask As Boolean

        Private mstrOldTaskName As String
        Private mstrNewTaskName As String
        Private mstrTaskToSelect As String

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeSetStartupTask

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Reads StartupTask.TaskName directly; if that access raises, the handler logs it and
        ''' resumes, leaving mstrOldTaskName as Nothing while the remaining lines still run.
        ''' </summary>
        Friend Sub New(ByRef objProject As CProject,
                ByVal strTaskName As String)

            On Error GoTo ProcError

            mobjProject = objProject

            mstrOldTaskName = objProject.StartupTask.TaskName

            mblnNewIsErrorTask = False

            ' Example: with error task "Cleanup", building the command for "Cleanup" sets the flag
            ' True, while building it for "Main" leaves it False; with no error task the flag
            ' stays False.
            If Not (objProject.ErrorTask Is Nothing) Then
                If objProject.ErrorTask.TaskName = strTaskName Then
                    mblnNewIsErrorTask = True
                End If
            End If

            mstrNewTaskName = strTaskName

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
#End Region

        ''' <summary>
        ''' Sets the new startup task with four False flags, then marks the project dirty and
        ''' needing publishing.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            Call mobjProject.SetStartupTask(mstrNewTaskName, False, False, False, False)

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrNewTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Order matters: the old startup task is restored first, and only then is the new task
        ''' reassigned as error task when the flag is set. Example: error task "Cleanup", startup
        ''' "Main"; Execute makes "Cleanup" the startup task; Undo sets "Main" back, then calls
        ''' SetErrorTask for "Cleanup". The selection stays on the new task name, unlike the other
        ''' task-role Undo methods, which select the old name.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            Call mobjProject.SetStartupTask(mstrOldTaskName, False, False, False, False)

            If mblnNewIsErrorTask = True Then
                Call mobjProject.SetErrorTask(mstrNewTaskName, True, False, False, False, "")
            End If

            mobjProject.Dirty.Dirty = True
            mstrTaskToSelect = mstrNewTaskName

            mobjProject.Publish.RequiresPublishing = True

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reports the project panel as the view for this change.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ProcError

            GetView = genmViewCenterView.genmViewCenterViewProjectPanel

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the selected name set by the last Execute or Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ProcError

            Return New List(Of String) From {mstrTaskToSelect}

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Records before-and-after values for each edited project property, plus the deployment
    ''' version, so the whole edit is applied or reverted as one undo step.
    ''' </summary>
    Friend Class CProjectProperties_Edit
        Implements CCommand.ICommand


        Private mobjProject As CProject
        ''' <summary>
        ''' Both dictionaries are keyed by property name and filled in the same loop, so normally
        ''' they hold the same keys.
        ''' </summary>
        Private dOldValues As Dictionary(Of String, Object)
        Private dNewValues As Dictionary(Of String, Object)
        ''' <summary>
        ''' The version is kept apart from the property dictionaries; Execute and Undo compare these
        ''' two fields to decide whether to touch it.
        ''' </summary>
        Private intNewDeploymentVersion As Integer = 0
        Private intOldDeploymentVersion As Integer = 0


        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeEditProjectProperties

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
        ''' <summary>
        ''' Must run while the project still holds the pre-edit values, because the old values are
        ''' read from the project's ProjectProperties, not from the objProperties argument.
        ''' </summary>
        Friend Sub New(
                ByVal objProject As CProject,
                ByVal intDeploymentVersion As Integer,
                ByVal objProperties As Object)

            On Error GoTo ProcError

            dOldValues = New Dictionary(Of String, Object)
            dNewValues = New Dictionary(Of String, Object)
            mobjProject = objProject
            intNewDeploymentVersion = intDeploymentVersion
            intOldDeploymentVersion = mobjProject.IntegrationPackage.DeploymentVersion

            For Each objProperty As CProperty In CType(objProperties, CProperties)
                ' Only properties whose Dirty flag is set are recorded. Example: three properties
                ' with only one edited produce one entry in each dictionary, so Execute and Undo
                ' write just that one.
                If objProperty.Dirty.Dirty = True Then
                    With mobjProject.ProjectProperties

                        ' If two properties share a name, Add raises; the handler resumes at the
                        ' next line, whose Add raises as well, so the first pair recorded for that
                        ' name is kept.
                        dOldValues.Add(objProperty.Name, .Value(objProperty.Name))
                        dNewValues.Add(objProperty.Name, objProperty.Value)

                    End With
                End If
            Next

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' The version is written only when it differs. Example: old 3, new 4 writes 4; old 3, new
        ''' 3 leaves it alone. Each recorded new property value is then written back by name.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            If intNewDeploymentVersion <> intOldDeploymentVersion Then
                mobjProject.IntegrationPackage.DeploymentVersion = intNewDeploymentVersion
            End If

            For Each objVariant As KeyValuePair(Of String, Object) In dNewValues
                mobjProject.ProjectProperties.SetValue(objVariant.Key, objVariant.Value, True)
            Next

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Uses the same comparison as Execute, so 3 is written back only when Execute wrote 4. It
        ''' then restores each recorded old value by name.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            If intNewDeploymentVersion <> intOldDeploymentVersion Then
                mobjProject.IntegrationPackage.DeploymentVersion = intOldDeploymentVersion
            End If

            For Each objVariant As KeyValuePair(Of String, Object) In dOldValues
                mobjProject.ProjectProperties.SetValue(objVariant.Key, objVariant.Value, True)
            Next

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
    End Class

    ''' <summary>
    ''' Undoable edit of the single PROJECTNOTES property; as a project-panel command it also
    ''' exposes the text it last applied through GetResult.
    ''' </summary>
    Friend Class CProjectProperties_EditNotes
        Implements CCommand.IProjectPanelCommand


        Private mobjProject As CProject

        Private mstrOldValue As String
        Private mstrNewValue As String
        ''' <summary>
        ''' The text applied by the most recent Execute or Undo; it stays Nothing until one of them
        ''' runs.
        ''' </summary>
        Private strResult As String


        ''' <summary>
        ''' Normally the old text is read from the project's PROJECTNOTES. When
        ''' blnOverrideOldNotesValue is True, strOldNotesOverride is used instead, so Undo restores
        ''' that string whatever the project holds; for example, True with "" makes Undo write empty
        ''' notes.
        ''' </summary>
        Friend Sub New(
                ByVal objProject As CProject,
                ByVal strNewNotes As String,
                Optional ByVal blnOverrideOldNotesValue As Boolean = False,
                Optional ByVal strOldNotesOverride As String = "")

            On Error GoTo ProcError

            mobjProject = objProject


            If blnOverrideOldNotesValue = False Then
                mstrOldValue = objProject.ProjectProperties.Value("PROJECTNOTES")
            Else
                mstrOldValue = strOldNotesOverride
            End If
            mstrNewValue = strNewNotes


            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the stored old and new texts through ByRef parameters. Both are optional, so a
        ''' caller can ask for just one.
        ''' </summary>
        Friend Sub GetDetails(
                Optional ByRef strOldValue As String = "",
                Optional ByRef strNewValue As String = "")

            On Error Resume Next

            strOldValue = mstrOldValue
            strNewValue = mstrNewValue


            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Writes the new notes and records them as the result that GetResult returns.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            mobjProject.ProjectProperties.SetValue("PROJECTNOTES", mstrNewValue, True)

            strResult = mstrNewValue


            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Writes the old notes captured at construction and records them as the result.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            mobjProject.ProjectProperties.SetValue("PROJECTNOTES", mstrOldValue, True)

            strResult = mstrOldValue


            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Tags this entry on the undo stack as a general-notes edit.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeEditGeneralNotes

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the text from the last Execute or Undo, or Nothing if neither has run.
        ''' </summary>
        Friend Function GetResult() As String Implements CCommand.IProjectPanelCommand.GetResult
            On Error GoTo ProcError

            GetResult = strResult

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Adds one variable. Undo removes it by name, so the stored name is the only link between the
    ''' two.
    ''' </summary>
    Friend Class CVariables_Add
        Implements CCommand.IViewsCommand
#Region "constructor"
        Private mobjProject As CProject

        Private mstrName As String
        Private mvenmVariableType As genmVariableDataType
        Private mobjValue As Object
        Private mstrNote As String
        Private mvenmCulture As genmLanguage

        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeAddVariable

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Only stores its arguments and reads nothing from the project, so unlike the other
        ''' commands it does not depend on the project's state when it is built.
        ''' </summary>
        Friend Sub New(
                ByVal objProject As CProject,
                ByVal strName As String,
                ByVal venmVariableType As genmVariableDataType,
                ByVal objValue As Object,
                ByVal strNote As String,
                ByVal venmCulture As genmLanguage)
            On Error GoTo ProcError

            mobjProject = objProject
            mstrName = strName
            mvenmVariableType = venmVariableType
            mobjValue = objValue
            mstrNote = strNote
            mvenmCulture = venmCulture

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
#End Region

        ''' <summary>
        ''' AddVariableByName takes the culture before the value, an order that differs from the
        ''' constructor's parameter order.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ProcError

            mobjProject.Variables.AddVariableByName(mstrName, mvenmVariableType, mvenmCulture, mobjValue, mstrNote, True)

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Deletes by the stored name, so any variable that has that name when Undo runs is the one
        ''' removed.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ProcError

            Call mobjProject.Variables.DeleteVariable(mstrName, False)

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        ''' <summary>
        ''' Directs the UI to the variables view.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ProcError

            GetView = genmViewCenterView.genmViewCenterViewVariables

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Selects the variable's name, whether Execute or Undo ran last.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            On Error GoTo ProcError

            GetSelection = New List(Of String) From {mstrName}

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

    Partial Friend Class CVariables_AddMultiple
        Implements CCommand.IViewsCommand
#Region "constructor"

        ''' <summary>
        ''' Tags this entry on the undo stack as a multi-variable add.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ProcError

            ItemType = genmUndoItemType.genmUndoItemTypeAddMultipleVariables

            On Error GoTo 0

            Exit Function

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Builds mlstVariables from new CVariable instances filled through Copy, so the command
        ''' keeps its own objects rather than the caller's. An empty input list leaves it empty.
        ''' </summary>
        Friend Sub New(
                ByVal objProject As CProject,
                ByVal lObjVariables As List(Of CVariable))

            On Error GoTo ProcError

            mlstVariables = New List(Of CVariable)

            mobjProject = objProject

            For Each objVariable As CVariable In lObjVariables
                Dim objNewVariable As New CVariable

                Call objNewVariable.Copy(objVariable)

                mlstVariables.Add(objNewVariable)
            Next

            On Error GoTo 0

            Exit Sub

ProcError:
            MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub
#End Region
    End Class

#End Region


End Class
