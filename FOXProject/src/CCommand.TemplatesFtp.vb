' Implements undoable commands that add, delete and edit a project's Excel connections, file
' templates and FTP connections, plus the opening of a lookup-list add command. The command
' classes hold the project and the affected objects: Execute applies the change to the matching
' project collection and Undo reverses it. Add and Delete mirror each other, adding whole objects
' and removing them by Name for templates or Letter for connections, while Edit keeps a snapshot
' of the entry from before the change and swaps the old and new keys. Each class also reports an
' undo item type, a center view and the keys of the entries it touched. Every method traps errors
' with On Error GoTo, logs the number, description and current method through MyPrintErr, and
' resumes at the next statement rather than raising to the caller.
Imports FOXCore
Imports FOXDiag
Imports FOXEnum

Partial Public Class CCommand
    Implements IDisposable


#Region "Excel Connections"

    Partial Friend Class CExcel_DeleteConnection
        Implements CCommand.IViewsCommand

        ''' <summary>
        ''' Reverses a delete by adding each stored connection object back into the project's Excel
        ''' connection collection, in the order of lstExcelConnections.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            ' If one add raises, the handler logs it and Resume Next moves on to the following
            ' loop step, so the remaining connections are still restored.
            For Each objExcelConnection As MibeVik.CExcelConnection In lstExcelConnections
                mobjProject.ExcelConnections.AddExcelConnectionByObject(objExcelConnection)
            Next

            On Error Resume Next
            Exit Sub

EH:
            ' Number and description are read first, while Err still holds them, and only then
            ' passed to MyPrintErr.
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Sub

        ''' <summary>
        ''' Names the center view that shows the entries this command touches; a constant return
        ''' like this cannot raise, so the handler is never reached in practice.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo EH

            Return genmViewCenterView.ExcelConnectionsView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

        ''' <summary>
        ''' Builds the keys of the affected entries from each connection's Letter, the same key the
        ''' connection commands use elsewhere in this file, so an empty stored list gives an empty
        ''' result.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelections As New List(Of String)

            On Error GoTo EH

            For Each objExcelConnection As MibeVik.CExcelConnection In lstExcelConnections
                lstSelections.Add(objExcelConnection.Letter)
            Next
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

    End Class

#End Region

#Region "FileTemplate"

    ''' <summary>
    ''' Undoable insert of one or more file templates: Execute adds the stored objects and Undo
    ''' deletes them again by Name, so Undo relies on each template keeping the name it had when it
    ''' was added.
    ''' </summary>
    Friend Class CFileTemplate_Add
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' This holds the caller's list object itself, not a copy, so changes the caller makes to
        ''' that list later alter what Execute, Undo and GetSelection iterate.
        ''' </summary>
        Private mlstFileTemplate As List(Of CFileTemplate)

        ''' <summary>
        ''' Tags the command as a file template insert for whatever undo list consumes
        ''' ICommand.ItemType.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFileTemplateInsert
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

        ''' <summary>
        ''' Only stores references; the templates are not added here, so nothing changes in the
        ''' project until Execute runs.
        ''' </summary>
        Friend Sub New(objProject As CProject, lstFileTemplate As List(Of CFileTemplate))
            On Error GoTo EH
            mobjProject = objProject
            mlstFileTemplate = lstFileTemplate
            On Error Resume Next
            Exit Sub
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Adds each stored template object to the project collection, in list order.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                ' A failure on one template is logged and the loop carries on, so a partly applied
                ' insert is possible and Undo will still try to delete every name in the list.
                mobjProject.FileTemplates.AddFileTemplateByObject(objFileTemplate)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reverses Execute by deleting each template by its Name; for example a list holding
        ''' templates named A and B leads to DeleteFileTemplate("A") and then
        ''' DeleteFileTemplate("B").
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                mobjProject.FileTemplates.DeleteFileTemplate(objFileTemplate.Name)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Sub

        ''' <summary>
        ''' All three file template commands report the same view, so undoing or redoing any of them
        ''' targets the file templates view.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo EH

            Return genmViewCenterView.FileTemplatesView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

        ''' <summary>
        ''' Returns the Name of each stored template, in list order; a template whose Name read
        ''' raises is logged and simply left out of the result.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelections As New List(Of String)

            On Error GoTo EH

            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                lstSelections.Add(objFileTemplate.Name)
            Next
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Undoable delete of file templates, the mirror of CFileTemplate_Add: Execute removes by Name
    ''' and Undo re-adds the same stored objects.
    ''' </summary>
    Friend Class CFileTemplate_Delete
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        Private mlstFileTemplate As List(Of CFileTemplate)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFileTemplateDelete
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function


        ''' <summary>
        ''' ByRef only concerns the caller's variable; the stored field points at the same List
        ''' instance the caller passed, and the templates themselves are kept so Undo can add them
        ''' back.
        ''' </summary>
        Friend Sub New(objProject As CProject, ByRef lstFileTemplates As List(Of CFileTemplate))
            On Error GoTo EH
            mobjProject = objProject
            mlstFileTemplate = lstFileTemplates
            On Error Resume Next
            Exit Sub
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Deletes each template by Name; the objects stay referenced in mlstFileTemplate, which is
        ''' what lets Undo restore them.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                mobjProject.FileTemplates.DeleteFileTemplate(objFileTemplate.Name)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Re-adds the kept template objects in their original list order through
        ''' AddFileTemplateByObject.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo

            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                mobjProject.FileTemplates.AddFileTemplateByObject(objFileTemplate)
            Next
            On Error Resume Next

            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo EH

            Return genmViewCenterView.FileTemplatesView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

        ''' <summary>
        ''' Selection keys are the template names whether the command was last executed or undone,
        ''' since the stored list never changes here.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelections As New List(Of String)
            On Error GoTo EH
            For Each objFileTemplate As CFileTemplate In mlstFileTemplate
                lstSelections.Add(objFileTemplate.Name)
            Next
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Undoable edit of one file template, keyed by name so that a rename can be applied and
    ''' reverted.
    ''' </summary>
    Friend Class CFileTemplate_Edit
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Snapshot of the template as it was in the project before the edit; Undo restores from
        ''' this, so it must not be the same object the project later updates.
        ''' </summary>
        Private mobjOriginalFileTemplate As CFileTemplate
        Private mobjNewFileTemplate As CFileTemplate
        ''' <summary>
        ''' Key of the entry to select after the last Execute or Undo; it stays at its initial value
        ''' until one of them has run.
        ''' </summary>
        Private mstrSelectionName As String = ""

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFileTemplateUpdate
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function


        ''' <summary>
        ''' Reads the current template under strOldFileTemplateName and fills a new CFileTemplate
        ''' from it, so the snapshot is a separate instance from the one held by the project.
        ''' </summary>
        Friend Sub New(objProject As CProject, strOldFileTemplateName As String, objNewFileTemplate As CFileTemplate)
            On Error GoTo EH

            mobjProject = objProject
            mobjOriginalFileTemplate = New CFileTemplate
            ' If the lookup or the copy raises, the error is logged and construction continues,
            ' leaving the snapshot as the freshly created instance while the new template is still
            ' stored.
            mobjOriginalFileTemplate.CopyFromFileTemplate(objProject.FileTemplates.FileTemplate(strOldFileTemplateName))
            mobjNewFileTemplate = objNewFileTemplate

            On Error Resume Next
            Exit Sub

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Applies the edit by replacing the entry found under the original name with a fresh
        ''' instance filled from mobjNewFileTemplate, so every Execute hands the project its own
        ''' instance rather than the stored new template.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            Dim objFileTemplate As New CFileTemplate
            objFileTemplate.CopyFromFileTemplate(mobjNewFileTemplate)
            ' Renaming A to B runs Update("A", copy of B) here, and Undo later runs Update("B",
            ' copy of A), so the key used always matches the name currently in the project.
            mobjProject.FileTemplates.Update(mobjOriginalFileTemplate.Name, objFileTemplate)
            ' The selection follows the new name, which is B in the rename example above.
            mstrSelectionName = objFileTemplate.Name

            On Error Resume Next
            objFileTemplate = Nothing
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Restores the snapshot by updating the entry under the new name with a fresh instance
        ''' filled from mobjOriginalFileTemplate, then points the selection back at the original
        ''' name.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo

            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            Dim objFileTemplate As New CFileTemplate
            objFileTemplate.CopyFromFileTemplate(mobjOriginalFileTemplate)
            mobjProject.FileTemplates.Update(mobjNewFileTemplate.Name, objFileTemplate)
            mstrSelectionName = mobjOriginalFileTemplate.Name

            On Error Resume Next
            ' Releasing the local only drops this method's reference; the project keeps the
            ' instance passed to Update.
            objFileTemplate = Nothing
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo EH

            Return genmViewCenterView.FileTemplatesView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns a one-item list holding the name recorded by the last Execute or Undo, so the
        ''' selection tracks which side of a rename is current.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo EH

            Return New List(Of String) From {mstrSelectionName}

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

    End Class

#End Region


#Region "Ftp Connection"

    ''' <summary>
    ''' Undoable insert of FTP connections, keyed by Letter: Execute adds the stored objects and
    ''' Undo deletes them by Letter.
    ''' </summary>
    Friend Class CFtpConnection_Add
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' The caller's list is held by reference, so later changes to it affect what Execute and
        ''' Undo act on.
        ''' </summary>
        Private mlstFtpConnection As List(Of FOXTechFTP.CFtpConnection)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFtpConnectionInsert
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

        Friend Sub New(objProject As CProject, lstFtpConnection As List(Of FOXTechFTP.CFtpConnection))
            On Error GoTo EH
            mobjProject = objProject
            mlstFtpConnection = lstFtpConnection
            On Error Resume Next
            Exit Sub
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Adds each stored connection to the project's FTP collection in list order; a failing add
        ''' is logged and the loop goes on to the next connection.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFtpConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                mobjProject.FTPConnections.AddFtpConnectionByObject(objFtpConnection)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Removes each added connection by its Letter; a connection whose Letter was changed after
        ''' the insert would no longer be found under the stored key.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            For Each objFTPConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                mobjProject.FTPConnections.DeleteFtpConnection(objFTPConnection.Letter)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo EH

            Return genmViewCenterView.FtpConnectionsView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

        ''' <summary>
        ''' Returns the Letter of each stored connection, the same keys Undo deletes by.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelections As New List(Of String)

            On Error GoTo EH

            For Each objFtpConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                lstSelections.Add(objFtpConnection.Letter)
            Next
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Undoable delete of FTP connections, the mirror of CFtpConnection_Add: Execute removes by
    ''' Letter and Undo re-adds the kept objects.
    ''' </summary>
    Friend Class CFtpConnection_Delete
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        Private mlstFtpConnection As List(Of FOXTechFTP.CFtpConnection)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFtpConnectionDelete
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function


        ''' <summary>
        ''' Stores the passed list instance as is; keeping the connection objects is what allows
        ''' Undo to bring them back.
        ''' </summary>
        Friend Sub New(objProject As CProject, ByRef lstFtpConnection As List(Of FOXTechFTP.CFtpConnection))
            On Error GoTo EH
            mobjProject = objProject
            mlstFtpConnection = lstFtpConnection
            On Error Resume Next
            Exit Sub
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Deletes each connection by Letter while its object stays referenced in mlstFtpConnection
        ''' for a later Undo.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFtpConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                mobjProject.FTPConnections.DeleteFtpConnection(objFtpConnection.Letter)
            Next
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Re-adds the kept connection objects in list order via AddFtpConnectionByObject.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo

            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH
            For Each objFtpConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                mobjProject.FTPConnections.AddFtpConnectionByObject(objFtpConnection)
            Next
            On Error Resume Next

            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView

            On Error GoTo EH

            Return genmViewCenterView.FtpConnectionsView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

        ''' <summary>
        ''' Keys are the Letters of the deleted connections, unchanged between Execute and Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection

            Dim lstSelections As New List(Of String)
            On Error GoTo EH
            For Each objFtpConnection As FOXTechFTP.CFtpConnection In mlstFtpConnection
                lstSelections.Add(objFtpConnection.Letter)
            Next
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' Undoable edit of one FTP connection, where the Letter is the key and may itself be changed
    ''' by the edit.
    ''' </summary>
    Friend Class CFtpConnection_Edit
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Filled from the project's connection at construction time, so it keeps the values from
        ''' before the edit even after Execute changes the project entry.
        ''' </summary>
        Private mobjOriginalFTPConnection As FOXTechFTP.CFtpConnection
        Private mobjNewFTPConnection As FOXTechFTP.CFtpConnection
        ''' <summary>
        ''' Letter to select after the last Execute or Undo, set by whichever of the two ran most
        ''' recently.
        ''' </summary>
        Private mstrSelectionLetter As String = ""

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitFtpConnectionUpdate
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function


        ''' <summary>
        ''' Looks up the existing connection by the given letter and fills a new CFtpConnection from
        ''' it; the new connection object is stored as given.
        ''' </summary>
        Friend Sub New(objProject As CProject, objOriginalFTPConnectionLetter As String, objNewFTPConnection As FOXTechFTP.CFtpConnection)
            On Error GoTo EH

            mobjProject = objProject
            mobjOriginalFTPConnection = New FOXTechFTP.CFtpConnection
            mobjOriginalFTPConnection.CopyFromFtpConnectionObject(objProject.FTPConnections.FtpConnection(objOriginalFTPConnectionLetter))
            mobjNewFTPConnection = objNewFTPConnection

            On Error Resume Next
            Exit Sub

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Passes the old letter as the lookup key followed by every edited field, so the entry is
        ''' updated in place instead of being deleted and re-added.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            ' Changing letter X to Y calls UpdateFtpConnection("X", "Y", …) here and
            ' UpdateFtpConnection("Y", "X", …) in Undo, with the same True flag both ways.
            mobjProject.FTPConnections.UpdateFtpConnection(mobjOriginalFTPConnection.Letter, mobjNewFTPConnection.Letter, mobjNewFTPConnection.Host, mobjNewFTPConnection.Port, mobjNewFTPConnection.LoginType, mobjNewFTPConnection.CredentialGUID, mobjNewFTPConnection.Note, True)
            mstrSelectionLetter = mobjNewFTPConnection.Letter
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reverts the edit by finding the entry under the new letter and writing back the
        ''' snapshot's letter, host, port, login type, credential GUID and note.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo

            Dim lngErr As Integer
            Dim strErr As String
            On Error GoTo EH

            mobjProject.FTPConnections.UpdateFtpConnection(mobjNewFTPConnection.Letter, mobjOriginalFTPConnection.Letter, mobjOriginalFTPConnection.Host, mobjOriginalFTPConnection.Port, mobjOriginalFTPConnection.LoginType, mobjOriginalFTPConnection.CredentialGUID, mobjOriginalFTPConnection.Note, True)
            ' The selection returns to the original letter, which is X in the example above.
            mstrSelectionLetter = mobjOriginalFTPConnection.Letter
            On Error Resume Next
            Exit Sub

EH:
            lngErr = Err.Number
            strErr = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo EH

            Return genmViewCenterView.FtpConnectionsView

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

        ''' <summary>
        ''' Wraps the letter recorded by the last Execute or Undo in a one-item list for the view.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelections As New List(Of String)

            On Error GoTo EH

            lstSelections.Add(mstrSelectionLetter)
            Return lstSelections

            On Error Resume Next
            Exit Function

EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

    End Class

#End Region

#Region "Lookup list"

    Partial Friend Class CLookupList_Add
        Implements CCommand.IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Holds the caller's list of lookup lists by reference, the same way the other add
        ''' commands hold their lists.
        ''' </summary>
        Private mlstLookupLists As List(Of FOXCore.CLookupList)

        ''' <summary>
        ''' Tags the command as a lookup list insert for the undo item type.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo EH
            Return genmUndoItemType.eitLookupListInsert
            On Error Resume Next
            Exit Function
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, lngErr, strErr)
            Resume Next
        End Function

        ''' <summary>
        ''' Stores the project and the list only; no lookup list is added to the project at
        ''' construction.
        ''' </summary>
        Friend Sub New(objProject As CProject, lstLookupLists As List(Of CLookupList))
            On Error GoTo EH
            mobjProject = objProject
            mlstLookupLists = lstLookupLists
            On Error Resume Next
            Exit Sub
EH:
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngErr, strErr)
            Resume Next
        End Sub

    End Class

#End Region

End Class
