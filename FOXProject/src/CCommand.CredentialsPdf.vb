' Provides undoable commands for the project's credentials, PDF connections and Slack connection.
' Each nested class captures the project and the affected items when it is built. Execute applies
' the change and Undo reverses it. ItemType returns a constant undo tag, and GetView and
' GetSelection tell the caller which center view to show and which items to select. Add and Delete
' commands mirror each other, while Edit commands keep a snapshot of the prior item and key Undo
' on the identifier that Execute applied. Every member uses the same On Error handler, which
' passes the error to MyPrintErr and resumes at the next statement, so a failure is reported
' rather than raised to the caller.
Imports FOXCore
Imports FOXDiag

Partial Public Class CCommand
    Implements IDisposable

    Partial Friend Class CCredential_Add
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose Credentials collection Execute and Undo change; it is held for the whole
        ''' life of the command.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Holds the caller's list reference, so items the caller later adds to or removes from
        ''' that list change what Execute, Undo and GetSelection work on.
        ''' </summary>
        Private mlstCredentials As List(Of CCredential)

        ''' <summary>
        ''' Constant tag marking this command as a credential add; it does not depend on whether
        ''' Execute has run.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PasswordAdd

            On Error Resume Next
            Exit Function
ErrorHandler:
            ' Err.Number and Err.Description are read first so the values logged belong to the
            ' failing statement, then passed with the current method to MyPrintErr.
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            ' Resume Next continues at the statement after the one that failed, so the method logs
            ' the error and carries on instead of raising it to its caller.
            Resume Next
        End Function

        ''' <summary>
        ''' Stores both arguments without checking them; a Nothing argument only shows up later,
        ''' when Execute, Undo or GetSelection dereferences it.
        ''' </summary>
        Friend Sub New(objProject As CProject, lstPasswords As List(Of CCredential))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstCredentials = lstPasswords

            ' Disables the jump to ErrorHandler and leaves before the label, so normal flow does
            ' not run the logging code.
            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Adds each credential object in list order. Because the handler resumes inside the loop,
        ''' one failing add is logged and the loop goes on with the next item, so the result can be
        ''' a partial add.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            For Each pwd In mlstCredentials
                mobjProject.Credentials.AddCredentialByObject(pwd)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Reverses Execute by deleting each credential by its GUID. The GUID is read at Undo time,
        ''' so each object must still carry the GUID it had when it was added.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            For Each pwd In mlstCredentials
                mobjProject.Credentials.DeleteCredential(pwd.GUID)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the credentials center view for the caller to display; the delete and edit
        ''' credential commands return the same view.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewCredentials

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Builds the selection from each credential's Name, in list order. An empty command list
        ''' gives an empty selection.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            ' The list is created before On Error, so it exists even if the loop fails. In that
            ' case the handler resumes at Next, and the list returned holds only the names that
            ' were read.
            Dim lstCredentials As New List(Of String)
            On Error GoTo ErrorHandler

            For Each pwd In mlstCredentials
                lstCredentials.Add(pwd.Name)
            Next

            Return lstCredentials

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

    End Class

    ''' <summary>
    ''' Mirror of CCredential_Add: Execute deletes each listed credential by GUID, and Undo passes
    ''' the held objects back to AddCredentialByObject, so those objects are the only source Undo
    ''' restores from.
    ''' </summary>
    Friend Class CCredential_Delete
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Credentials to delete; they must still describe the removed entries when Undo re-adds
        ''' them.
        ''' </summary>
        Private mlstPasswords As List(Of CCredential)

        ''' <summary>
        ''' Constant tag marking this command as a credential delete.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PasswordDelete

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' ByVal on a reference type still passes the reference, so the stored list is the caller's
        ''' own list, as in the add command.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal lstPasswords As List(Of CCredential))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstPasswords = lstPasswords

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Deletes one credential at a time by GUID; a failure on one item is logged and the
        ''' remaining items are still deleted.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            For Each pwd In mlstPasswords
                mobjProject.Credentials.DeleteCredential(pwd.GUID)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Re-adds the held objects in list order, passing them as they are rather than rebuilding
        ''' them from their fields.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            For Each pwd In mlstPasswords
                mobjProject.Credentials.AddCredentialByObject(pwd)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewCredentials

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the Name of each listed credential. The list is rebuilt on every call, so the
        ''' result is the same whether Execute or Undo ran last.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstPasswords As New List(Of String)
            On Error GoTo ErrorHandler

            For Each pwd In mlstPasswords
                lstPasswords.Add(pwd.Name)
            Next

            Return lstPasswords

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Replaces one credential with another and can swap back. Unlike the add and delete commands,
    ''' it records which GUID the last Execute or Undo applied, so GetSelection reports the entry
    ''' that now holds the data.
    ''' </summary>
    Friend Class CCredential_Edit
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Holds what Clone returned at construction. Undo writes this object back over the edited
        ''' entry.
        ''' </summary>
        Private mobjOriginalCredential As CCredential
        ''' <summary>
        ''' Replacement credential, kept as the caller's reference. Its GUID is the key Undo uses to
        ''' find the edited entry.
        ''' </summary>
        Private mobjNewCredential As CCredential
        ''' <summary>
        ''' Starts empty, so GetSelection before the first Execute returns a list with one empty
        ''' string. Execute and Undo set it to a GUID, not to a name.
        ''' </summary>
        Private mstrSelectionName As String = ""

        ''' <summary>
        ''' Constant tag marking this command as a credential edit.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PasswordEdit

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Use this overload when the caller already holds the original credential object; Clone is
        ''' called here, before Execute touches the collection.
        ''' </summary>
        Friend Sub New(objProject As CProject, strOriginalCredential As CCredential, objNewCredential As CCredential)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            ' If the argument is Nothing, the Clone call raises. The error is logged, Resume Next
            ' moves on, and the original is left unset.
            mobjOriginalCredential = strOriginalCredential.Clone
            mobjNewCredential = objNewCredential

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Use this overload when only the GUID is known: the original is looked up in the
        ''' project's credentials and then cloned.
        ''' </summary>
        Friend Sub New(objProject As CProject, strGUID As String, objNewCredential As CCredential)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            ' If the lookup yields Nothing, Clone raises and the error is logged.
            ' mobjOriginalCredential then stays Nothing, so a later Execute fails on its first
            ' statement and is logged the same way.
            mobjOriginalCredential = objProject.Credentials.Credential(strGUID).Clone
            mobjNewCredential = objNewCredential

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Writes the new credential over the entry found under the original GUID. It then records
        ''' the new GUID, because that is the key Undo looks the entry up by.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            mobjProject.Credentials.UpdateCredential(mobjOriginalCredential.GUID, mobjNewCredential)
            mstrSelectionName = mobjNewCredential.GUID

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Looks the entry up by the new GUID and writes the snapshot back, restoring the data and
        ''' the original GUID. For example, an edit from GUID A to GUID B runs UpdateCredential(A,
        ''' new) in Execute and UpdateCredential(B, original) in Undo, leaving the selection on A.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            mobjProject.Credentials.UpdateCredential(mobjNewCredential.GUID, mobjOriginalCredential)
            mstrSelectionName = mobjOriginalCredential.GUID

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the credentials view, the same view as the other credential commands.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewCredentials

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns a one-item selection holding the GUID set by the last Execute or Undo; this
        ''' differs from the add and delete commands, which return Names.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            lstSelection.Add(mstrSelectionName)
            Return lstSelection

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Adds PDF connections, which are identified by their Letter: Execute adds each object and
    ''' Undo deletes each one by its Letter.
    ''' </summary>
    Friend Class CPdfConnection_Add
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Connections to add, kept as the caller's list; their Letter values key both Undo and the
        ''' selection.
        ''' </summary>
        Private mlstPdfConnection As List(Of FOXTechPDF.CPdfConnection)

        ''' <summary>
        ''' Constant tag marking this command as a PDF connection add.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PdfConnectionAdd

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Only stores references; nothing reaches the project until Execute runs.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal lstPdfConnection As List(Of FOXTechPDF.CPdfConnection))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstPdfConnection = lstPdfConnection

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Adds each connection object in list order; on error the handler logs it and the loop
        ''' continues with the next connection.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                mobjProject.PdfConnections.AddPdfConnectionByObject(objPdfConnection)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Deletes by the Letter each object carries when Undo runs, so a Letter changed after
        ''' Execute would send the delete to the changed Letter.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                mobjProject.PdfConnections.DeletePDFConnection(objPdfConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the PDF connections view, which all three PDF connection commands share.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewPdfConnections

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns each connection's Letter in list order, the same key Undo deletes by.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstPdfConnection As New List(Of String)
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                lstPdfConnection.Add(objPdfConnection.Letter)
            Next

            Return lstPdfConnection

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Mirror of CPdfConnection_Add: Execute deletes each listed connection by Letter, and Undo
    ''' re-adds the held objects.
    ''' </summary>
    Friend Class CPdfConnection_Delete
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' These objects are what Undo re-adds, so they need to keep the values they had when
        ''' Execute removed them.
        ''' </summary>
        Private mlstPdfConnection As List(Of FOXTechPDF.CPdfConnection)

        ''' <summary>
        ''' Constant tag marking this command as a PDF connection delete.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PdfConnectionDelete

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' As with the other list commands, the stored list is the caller's reference and is not
        ''' checked here.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal lstPdfConnection As List(Of FOXTechPDF.CPdfConnection))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstPdfConnection = lstPdfConnection

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Removes each connection by Letter in list order; a failure is logged and the remaining
        ''' connections are still removed.
        ''' </summary>
        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                mobjProject.PdfConnections.DeletePDFConnection(objPdfConnection.Letter)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Puts the held objects back through AddPdfConnectionByObject in the same list order.
        ''' </summary>
        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                mobjProject.PdfConnections.AddPdfConnectionByObject(objPdfConnection)
            Next

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the PDF connections view.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewPdfConnections

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the Letter of each listed connection, the same keys Execute deletes by.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstPdfConnection As New List(Of String)
            On Error GoTo ErrorHandler

            For Each objPdfConnection In mlstPdfConnection
                lstPdfConnection.Add(objPdfConnection.Letter)
            Next

            Return lstPdfConnection

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Edits one PDF connection and may change its Letter. The Letter is both the lookup key and
    ''' the selection, so Execute and Undo each record which Letter the entry ends up under.
    ''' </summary>
    Friend Class CPdfConnection_Edit
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Snapshot built at construction from the project's connection with the given Letter; Undo
        ''' writes its Letter, PdfName and Note back.
        ''' </summary>
        Private mobjOriginalConnection As FOXTechPDF.CPdfConnection
        ''' <summary>
        ''' Target values; only Letter, PdfName and Note from this object are passed to the update.
        ''' </summary>
        Private mobjNewConnection As FOXTechPDF.CPdfConnection
        ''' <summary>
        ''' Empty until Execute or Undo runs, so an early GetSelection returns one empty string.
        ''' </summary>
        Private mstrSelectionLetter As String = ""

        ''' <summary>
        ''' Constant tag marking this command as a PDF connection edit.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.PdfConnectionEdit

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Takes the original connection by Letter rather than as an object, and fills a new
        ''' CPdfConnection instance from the project's entry.
        ''' </summary>
        Friend Sub New(objProject As CProject, objOriginalConnectionLetter As String, objNewConnection As FOXTechPDF.CPdfConnection)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            ' A fresh instance is created because CopyFromPdfConnectionObject fills an existing
            ' object. If the lookup on the next line raises, the error is logged and the snapshot
            ' keeps what the parameterless constructor set.
            mobjOriginalConnection = New FOXTechPDF.CPdfConnection()
            mobjOriginalConnection.CopyFromPdfConnectionObject(objProject.PdfConnections.PdfConnection(objOriginalConnectionLetter))
            mobjNewConnection = objNewConnection

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            ' Updates the entry found under the original Letter to the new Letter, PdfName and
            ' Note, passing True as the last argument. The new Letter is then recorded, because
            ' the entry is now found under it.
            mobjProject.PdfConnections.UpdatePDFConnection(mobjOriginalConnection.Letter, mobjNewConnection.Letter, mobjNewConnection.PdfName, mobjNewConnection.Note, True)
            mstrSelectionLetter = mobjNewConnection.Letter

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            ' Inverse of Execute with the key roles swapped. For an edit from Letter A to Letter
            ' B, Execute calls UpdatePDFConnection(A, B, ...) and Undo calls
            ' UpdatePDFConnection(B, A, ...), which leaves the selection on A.
            mobjProject.PdfConnections.UpdatePDFConnection(mobjNewConnection.Letter, mobjOriginalConnection.Letter, mobjOriginalConnection.PdfName, mobjOriginalConnection.Note, True)
            mstrSelectionLetter = mobjOriginalConnection.Letter

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the PDF connections view.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewPdfConnections

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns the Letter last applied by Execute or Undo as a one-item list.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            lstSelection.Add(mstrSelectionLetter)
            Return lstSelection

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function
    End Class

    ''' <summary>
    ''' Adds one Slack connection from separate field values rather than from an object. It caches
    ''' the created object after the first Execute, so a later Execute after Undo re-adds that
    ''' object instead of creating a new one.
    ''' </summary>
    Friend Class CSlackConnection_Add
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Letter of the new connection. It is used to fetch the created object, as the key Undo
        ''' deletes by, and as the selection.
        ''' </summary>
        Private mstrLetter As String
        ''' <summary>
        ''' This value, the webhook URL and the note are passed only to the first AddSlackConnection
        ''' call; later runs use the cached object.
        ''' </summary>
        Private mstrSlackName As String
        Private mstrWebhookURL As String
        Private mstrNote As String
        ''' <summary>
        ''' Nothing until the first Execute; whether it is Nothing decides if Execute creates a new
        ''' connection or re-adds this one.
        ''' </summary>
        Private mobjSlackConnection As FOXTechSlack.CSlackConnection = Nothing

        ''' <summary>
        ''' Constant tag marking this command as a Slack connection add.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType Implements CCommand.ICommand.ItemType
            On Error GoTo ErrorHandler

            Return FOXEnum.genmUndoItemType.SlackConnectionAdd

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Stores the values only; the connection is created on the first Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strLetter As String, ByVal strSlackName As String, ByVal strWebhookURL As String, ByVal strNote As String)
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mstrLetter = strLetter
            mstrSlackName = strSlackName
            mstrWebhookURL = strWebhookURL
            mstrNote = strNote

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        Friend Sub Execute() Implements CCommand.ICommand.Execute
            On Error GoTo ErrorHandler

            ' On the first run, Execute creates the connection from the stored values and reads
            ' the created object back by Letter. On later runs after Undo, it re-adds the cached
            ' object rather than building a new one from the strings.
            If mobjSlackConnection Is Nothing Then
                mobjProject.SlackConnections.AddSlackConnection(mstrLetter, mstrSlackName, mstrWebhookURL, mstrNote)
                ' If this lookup returns Nothing, the cache stays empty and the next Execute takes
                ' the create path again.
                mobjSlackConnection = mobjProject.SlackConnections.SlackConnection(mstrLetter)
            Else
                mobjProject.SlackConnections.AddSlackConnectionByObject(mobjSlackConnection)
            End If

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        Friend Sub Undo() Implements CCommand.ICommand.Undo
            On Error GoTo ErrorHandler

            ' Deletes by the stored Letter and keeps the cached object, so a following Execute can
            ' add it back.
            mobjProject.SlackConnections.DeleteSlackConnection(mstrLetter)

            On Error Resume Next
            Exit Sub
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Sub

        ''' <summary>
        ''' Returns the Slack connections view.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView Implements CCommand.IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return FOXEnum.genmViewCenterView.ViewSlackConnections

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

        ''' <summary>
        ''' Returns a one-item selection of the stored Letter; it is the same whether Execute or
        ''' Undo ran last.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements CCommand.IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)
            On Error GoTo ErrorHandler

            lstSelection.Add(mstrLetter)

            Return lstSelection

            On Error Resume Next
            Exit Function
ErrorHandler:
            Dim lngThisErrNumber As Integer : lngThisErrNumber = Err.Number : Dim strThisErrDescription As String : strThisErrDescription = Err.Description : MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), lngThisErrNumber, strThisErrDescription)
            Resume Next
        End Function

    End Class

End Class
