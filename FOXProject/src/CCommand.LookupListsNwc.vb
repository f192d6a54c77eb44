' Defines the undoable commands for adding, deleting and editing lookup lists and NWC connections
' in a CProject, as classes nested in CCommand. Each command takes the project and its data when
' it is built. Execute applies the change to the project's collections and Undo reverses it.
' GetView and GetSelection name a view and the names or letters of the items involved. The edit
' commands read the current values from the project in their constructors, so they must be built
' before the change is applied, and Execute must run before Undo. Every routine logs errors
' through modDiag.MyPrintErr and then resumes at the statement after the one that failed.
Option Strict Off
Option Explicit On

Imports FOXCore
Imports FOXCore.FOXEnumerations
Imports FOXCore.FOXControlledMaintenance
Imports FOXCore.FOXSecurity
Imports FOXCore.FOXIO
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXWin32.modWin32
Imports FOXEncrypt.modEncrypt
Imports FOXLanguage.modMsgBox
Imports FOXCollection.modCollection
Imports FOXTechHllapi.modCollection
Imports FOXTechUIA.modCollection
Imports FOXTechBrowser.modCollection
Imports LandeZa.modCollection
Imports MibeVik.modCollection
Imports FOXEncryption.modEncryption
Imports FOXTechSAP.modCollection

Partial Public Class CCommand

#Region "Classes to implement modeless undos"

    ''' <summary>
    ''' This class is used to implement modeless undo for Credential_Add.
    ''' </summary>
    Partial Friend Class CCredential_Add
        Implements IViewsCommand

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for LookupList_Add.
    ''' </summary>
    Partial Friend Class CLookupList_Add
        Implements IViewsCommand

        ''' <summary>
        ''' Adds each lookup list object in mlstLookupLists to the project, in list order. Undo
        ''' removes them by name, so Execute and Undo must alternate.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupLists
                mobjProject.LookupLists.AddLookupListByObject(objLookupList, True)
            Next objLookupList

            On Error Resume Next
            Exit Sub

' Logs the error for this method, then Resume Next continues after the failing statement. Inside
' the loop, a failed add is skipped and the loop moves on to the next list.
ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Deletes by each list's current Name, so it removes whatever list in the project holds
        ''' that name when Undo runs. If a list was renamed after Execute, its old name no longer
        ''' matches.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupLists
                mobjProject.LookupLists.DeleteLookupList(objLookupList.Name, True)
            Next objLookupList

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns a constant. The names from GetSelection are lookup-list names, which go with
        ''' this view value.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.LookupListsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Builds the lookup-list names in the same order as mlstLookupLists. If reading a name
        ''' fails, that entry is logged and left out, and the rest are still returned.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupLists
                lstSelection.Add(objLookupList.Name)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for LookupList_Delete.
    ''' </summary>
    Friend Class CLookupList_Delete
        Implements IViewsCommand

        ''' <summary>
        ''' The project whose LookupLists collection Execute and Undo change.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' Holds the caller's list object itself, not a copy. Execute, Undo and GetSelection all
        ''' walk whatever that list contains when they run.
        ''' </summary>
        Private mlstLookupList As List(Of CLookupList)

        ''' <summary>
        ''' Fixed tag that identifies this command as a lookup-list delete among the undo item
        ''' types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeLookupListDelete

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Only stores references. Nothing is read from the project here, so the list objects must
        ''' already be the ones that Undo should put back.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal lstLookupList As List(Of CLookupList))
            On Error GoTo ErrorHandler

            mobjProject = objProject
            mlstLookupList = lstLookupList

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Removes each list from the project by name, in list order. The objects stay in
        ''' mlstLookupList, which is what lets Undo restore them.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupList
                mobjProject.LookupLists.DeleteLookupList(objLookupList.Name, True)
            Next objLookupList

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Puts the same CLookupList instances back, not rebuilt ones, in list order. Any change
        ''' made to those objects while they were deleted comes back with them.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupList
                mobjProject.LookupLists.AddLookupListByObject(objLookupList, True)
            Next objLookupList

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Same view value as the other lookup-list commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.LookupListsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Reports the names of every list in the command, whether or not the delete succeeded for
        ''' each one.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            For Each objLookupList In mlstLookupList
                lstSelection.Add(objLookupList.Name)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for LookupList_Edit.
    ''' </summary>
    Friend Class CLookupList_Edit
        Implements IViewsCommand

        ''' <summary>
        ''' The project this command was built for. The edit itself goes through mobjLookupLists.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' Filled by CopyFromLookupList into a fresh CLookupList instead of holding the project's
        ''' object. Its Name is the key Execute renames from and the name Undo restores.
        ''' </summary>
        Private mobjOriginalLookupList As CLookupList
        ''' <summary>
        ''' The caller's object, held by reference. Its Name, Description and contents are what
        ''' Execute writes, and its Name is the key Undo looks up.
        ''' </summary>
        Private mobjNewLookupList As CLookupList
        ''' <summary>
        ''' Captured once at construction. Execute and Undo work on this collection object rather
        ''' than reading objProject.LookupLists again.
        ''' </summary>
        Private mobjLookupLists As CLookupLists

        ''' <summary>
        ''' Set by Execute and Undo to the name of the list that exists after the call. GetSelection
        ''' reports it.
        ''' </summary>
        Private mstrSelectionName As String = ""

        ''' <summary>
        ''' Fixed tag that identifies this command as a lookup-list edit among the undo item types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeLookupListEdit

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Must be built before the edit is applied, because the original is read from the project
        ''' by strOriginalListName at this point.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strOriginalListName As String, ByVal objNewList As CLookupList)
            On Error GoTo ErrorHandler

            mobjProject = objProject

            mobjOriginalLookupList = New CLookupList
            mobjLookupLists = objProject.LookupLists
            ' Copies from the live entry looked up by the old name. If the lookup or copy fails,
            ' the error is logged and construction goes on with the new list still assigned.
            mobjOriginalLookupList.CopyFromLookupList(objProject.LookupLists.LookupList(strOriginalListName))
            mobjNewLookupList = objNewList

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Updates the entry under the original name to the new name, description and contents. For
        ''' example, original "A" and new "B": Execute turns entry A into B and sets the selection
        ''' to B. Undo turns B back into A with A's saved description and contents and sets the
        ''' selection to A.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            mobjLookupLists.UpdateLookupList(mobjOriginalLookupList.Name, mobjNewLookupList.Name, _
                                             mobjNewLookupList.Description, mobjNewLookupList)
            mstrSelectionName = mobjNewLookupList.Name

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Mirror of Execute. It looks up the entry by the new name and writes back the snapshot
        ''' taken in the constructor. This only finds the entry if the new name is still in use.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            mobjLookupLists.UpdateLookupList(mobjNewLookupList.Name, mobjOriginalLookupList.Name, _
                                             mobjOriginalLookupList.Description, mobjOriginalLookupList)
            mstrSelectionName = mobjOriginalLookupList.Name

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Same view value as the other lookup-list commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.LookupListsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Always a one-item list holding the name recorded by the most recent Execute or Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            lstSelection.Add(mstrSelectionName)

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

    ''' <summary>
    ''' This class is used to implement modeless undo for NWCConnection_Add.
    ''' </summary>
    Friend Class CNWCConnection_Add
        Implements IViewsCommand

        ''' <summary>
        ''' The project whose NWCConnections collection is changed.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' The letter is the key for this connection. Execute reads the connection back by it, and
        ''' Undo and GetSelection use it too.
        ''' </summary>
        Private mstrLetter As String
        Private mstrNWCName As String
        Private mstrAccessToken As String
        Private mstrNote As String

        ''' <summary>
        ''' Stays Nothing until the first Execute. Execute checks it to tell a first run from a
        ''' redo.
        ''' </summary>
        Private mobjNWCConnection As IxsaZo.CNWCConnection = Nothing

        ''' <summary>
        ''' Fixed tag that identifies this command as an NWC connection add among the undo item
        ''' types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeNWCConnectionAdd

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Only stores the values. Nothing is added to the project until Execute runs.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
                       ByVal strLetter As String, ByVal strNWCName As String, _
                       ByVal strAccessToken As String, ByVal strNote As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject

            mstrLetter = strLetter
            mstrNWCName = strNWCName
            mstrAccessToken = strAccessToken
            mstrNote = strNote

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' On the first run, creates the connection from the stored values and keeps the object
        ''' found under mstrLetter. On later runs, after an Undo, it re-adds that kept object, so a
        ''' redo restores the same instance rather than building a new one.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            If mobjNWCConnection Is Nothing Then
                mobjProject.NWCConnections.AddNWCConnection(mstrLetter, mstrNWCName, _
                                                                mstrAccessToken, mstrNote)
                mobjNWCConnection = mobjProject.NWCConnections.NWCConnection(mstrLetter)
            Else
                mobjProject.NWCConnections.AddNWCConnectionByObject(mobjNWCConnection)
            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Deletes whatever connection holds mstrLetter. mobjNWCConnection is kept, so the next
        ''' Execute can re-add it.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            mobjProject.NWCConnections.DeleteNWCConnection(mstrLetter)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns a constant. The letters from GetSelection go with this view value.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.NWCConnectionsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' One-item list with the letter given to the constructor.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            lstSelection.Add(mstrLetter)

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for NWCConnection_AddMultiple.
    ''' </summary>
    Friend Class CNWCConnection_AddMultiple
        Implements IViewsCommand

        ''' <summary>
        ''' The project whose NWCConnections collection is changed.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' This is the same list reference the caller passed in. Later changes the caller makes to
        ''' that list are seen by Execute and GetSelection. Undo walks only the connections the last
        ''' Execute added.
        ''' </summary>
        Private mlstNWCConnections As List(Of IxsaZo.CNWCConnection)
        ''' <summary>
        ''' Records which connections the last Execute actually added. Undo deletes only these.
        ''' </summary>
        Private mlstAddedNWCConnections As New List(Of IxsaZo.CNWCConnection)

        ''' <summary>
        ''' Fixed tag that identifies this command as a multiple NWC connection add among the undo
        ''' item types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeNWCConnectionAddMultiple

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' The parameter is ByRef, but it is never reassigned here. The caller's variable stays the
        ''' same, and only the list reference is stored.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
                       ByRef lstNWCConnections As List(Of IxsaZo.CNWCConnection))

            On Error GoTo ErrorHandler

            mobjProject = objProject

            mlstNWCConnections = lstNWCConnections

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Clears the added list first, so running Execute again after an Undo does not collect the
        ''' same connection twice. Each connection is added by object only when
        ''' GetNextAvailableLetter returns True for its letter. For example, with three connections
        ''' where the check fails for the second, only the first and third are added and recorded.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            mlstAddedNWCConnections.Clear()
            For Each objNWCConnection In mlstNWCConnections
                With mobjProject.NWCConnections
                    ' The empty second argument is passed as is. Only a True result leads to the
                    ' add and the record.
                    If .GetNextAvailableLetter(objNWCConnection.Letter, "") = True Then
                        mobjProject.NWCConnections.AddNWCConnectionByObject(objNWCConnection)
                        mlstAddedNWCConnections.Add(objNWCConnection)
                    End If
                End With
            Next objNWCConnection

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            ' mlstAddedNWCConnections is not cleared here. It keeps the record of the last Execute
            ' until the next Execute rebuilds it.
            For Each objNWCConnection In mlstAddedNWCConnections
                ' Deletes by the letter of each connection Execute added, in list order.
                mobjProject.NWCConnections.DeleteNWCConnection(objNWCConnection.Letter)
            Next objNWCConnection

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Same view value as the other NWC connection commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.NWCConnectionsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Walks the full input list, not just the added ones. In the three-connection example, all
        ''' three letters are reported even though only two were added.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            For Each objNWCConnection In mlstNWCConnections
                lstSelection.Add(objNWCConnection.Letter)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for NWCConnection_Delete.
    ''' </summary>
    Friend Class CNWCConnection_Delete
        Implements IViewsCommand

        ''' <summary>
        ''' The project whose NWCConnections collection is changed.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' The caller's list, held by reference. The objects in it are what Undo re-adds.
        ''' </summary>
        Private mlstNWCConnection As List(Of IxsaZo.CNWCConnection)

        ''' <summary>
        ''' Fixed tag that identifies this command as an NWC connection delete among the undo item
        ''' types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeNWCConnectionDelete

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Stores references only. Nothing is removed until Execute runs.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
                       ByVal lstNWCConnection As List(Of IxsaZo.CNWCConnection))

            On Error GoTo ErrorHandler

            mobjProject = objProject

            mlstNWCConnection = lstNWCConnection

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Deletes each connection by its Letter, in list order. The objects stay in
        ''' mlstNWCConnection so Undo can restore them.
        ''' </summary>
        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            For Each objNWCConnection In mlstNWCConnection
                mobjProject.NWCConnections.DeleteNWCConnection(objNWCConnection.Letter)
            Next objNWCConnection

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Re-adds the same connection instances, in list order, which restores every value they
        ''' held when deleted.
        ''' </summary>
        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            For Each objNWCConnection In mlstNWCConnection
                mobjProject.NWCConnections.AddNWCConnectionByObject(objNWCConnection)
            Next objNWCConnection

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Same view value as the other NWC connection commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.NWCConnectionsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Letters of every connection in the command, in list order.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            For Each objNWCConnection In mlstNWCConnection
                lstSelection.Add(objNWCConnection.Letter)
            Next

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class
    ''' <summary>
    ''' This class is used to implement modeless undo for NWCConnection_Edit.
    ''' </summary>
    Friend Class CNWCConnection_Edit
        Implements IViewsCommand

        ''' <summary>
        ''' The project whose NWCConnections collection is changed.
        ''' </summary>
        Private mobjProject As CProject

        ''' <summary>
        ''' Values read from the project's connection under the old letter at construction. Undo
        ''' writes them back.
        ''' </summary>
        Private mstrOldLetter As String
        Private mstrOldNWCName As String
        Private mstrOldAccessToken As String
        Private mstrOldNote As String

        ''' <summary>
        ''' Values given by the caller. Execute writes them.
        ''' </summary>
        Private mstrNewLetter As String
        Private mstrNewNWCName As String
        Private mstrNewAccessToken As String
        Private mstrNewNote As String

        ''' <summary>
        ''' Set by Execute and refreshed by Undo to the connection under the letter that is current
        ''' afterwards. It is Nothing until the first Execute, which Undo and GetSelection rely on.
        ''' </summary>
        Private mobjNWCConnection As IxsaZo.CNWCConnection


        ''' <summary>
        ''' Fixed tag that identifies this command as an NWC connection edit among the undo item
        ''' types.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler

            Return genmUndoItemType.genmUndoItemTypeNWCConnectionEdit

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Snapshots the existing connection under strOldLetter, so it must be built before
        ''' UpdateNWCConnection is applied elsewhere. Otherwise the snapshot would hold the new
        ''' values.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
                       ByVal strOldLetter As String, ByVal strNewLetter As String, _
                       ByVal strNWCName As String, ByVal strAccessToken As String, ByVal strNote As String)

            On Error GoTo ErrorHandler

            mobjProject = objProject

            With objProject.NWCConnections.NWCConnection(strOldLetter)
                mstrOldLetter = strOldLetter
                mstrOldNWCName = .NWCName
                mstrOldAccessToken = .AccessToken
                mstrOldNote = .Note
            End With

            mstrNewLetter = strNewLetter
            mstrNewNWCName = strNWCName
            mstrNewAccessToken = strAccessToken
            mstrNewNote = strNote

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            ' Moves the connection from the old letter to the new one with the new values. For
            ' example, old "P" and new "Q": the entry at P becomes Q with the new name, token and
            ' note, and the object at Q is kept.
            mobjProject.NWCConnections.UpdateNWCConnection(mstrOldLetter, mstrNewLetter, _
                                                    mstrNewNWCName, mstrNewAccessToken, _
                                                    mstrNewNote, True)
            mobjNWCConnection = mobjProject.NWCConnections.NWCConnection(mstrNewLetter)

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            ' Skips the revert until Execute has set mobjNWCConnection, so an Undo before any
            ' Execute changes nothing.
            If Not mobjNWCConnection Is Nothing Then
                ' Moves the connection back from the new letter to the old one and restores the
                ' snapshot values. In the example, Q becomes P with the saved values.
                mobjProject.NWCConnections.UpdateNWCConnection(mstrNewLetter, mstrOldLetter, _
                                                        mstrOldNWCName, mstrOldAccessToken, _
                                                            mstrOldNote, True)
                ' Points at the connection under the old letter. After Undo, GetSelection reports
                ' the old letter, and the next Execute can again update from old to new.
                mobjNWCConnection = mobjProject.NWCConnections.NWCConnection(mstrOldLetter)
            End If

            On Error Resume Next
            Exit Sub

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Same view value as the other NWC connection commands.
        ''' </summary>
        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler

            Return genmViewCenterView.NWCConnectionsView

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            Dim lstSelection As New List(Of String)

            On Error GoTo ErrorHandler

            ' Reads the letter from the current connection object. If Execute has never run, this
            ' access fails, the error is logged, and execution resumes at the Return, which gives
            ' an empty list.
            lstSelection.Add(mobjNWCConnection.Letter)

            Return lstSelection

            On Error Resume Next
            Exit Function

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

End Class
