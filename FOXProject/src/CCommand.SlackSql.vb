' Undo and redo command objects for a project's Slack and SQL connection lists. Each class
' captures what it needs when it is built. Execute applies the change to the project's collection
' and Undo reverses it. GetView and GetSelection tell the caller which connection view to show and
' which letters to select there. Connections are keyed by their letter, so deletes, updates and
' selections all go through the Letter value. The edit commands snapshot the current field values
' in their constructors, so they must be built before the change is applied. Every method logs
' errors through MyPrintErr and resumes at the next statement instead of raising them to the
' caller.
Option Strict Off
Option Explicit On

Imports FOXCollection
Imports FOXDiag
Imports FOXEnum
Imports FOXEnum.genmCommandType
Imports FOXClientLicense.modClientLicense
Imports FOXEncryption.modEncryption
Imports FOXLanguage
Imports FOXProject.CCommand
Imports FOXWin32

Partial Public Class CCommand
	Implements IDisposable

#Region "CSlackConnection_AddMultiple Class"

    ''' <summary>
    ''' Undo entry for adding a batch of Slack connections at once. The list is kept by reference,
    ''' not copied. Execute and GetSelection therefore act on whatever that list holds when they
    ''' run, including changes the caller makes later. Undo acts on the connections the last
    ''' Execute added.
    ''' </summary>
    Friend Class CSlackConnection_AddMultiple
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose SlackConnections collection this command changes; it is set once in the
        ''' constructor and used by Execute and Undo.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Candidate connections to add, as handed in by the caller.
        ''' </summary>
        Private mlstSlackConnections As List (Of FOXTechSlack.CSlackConnection)
        ''' <summary>
        ''' Emptied at the start of each Execute, so running Execute again for a redo rebuilds this
        ''' record instead of adding duplicate entries to it.
        ''' </summary>
        Private mlstAddedSlackConnections As New List (Of FOXTechSlack.CSlackConnection)

        ''' <summary>
        ''' Tags this undo entry with its kind, so the undo machinery can tell a batch Slack add
        ''' from the other entries in this file.
        ''' </summary>
        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            ' When a statement below raises, control jumps to HandleError, which logs the method,
            ' error number and description through MyPrintErr. Resume Next then continues at the
            ' statement after the one that failed. Every method in this file uses the same
            ' pattern.
            On Error GoTo HandleError

            ItemType = genmUndoItemType.eAddMultipleSlackConnections

            ' On the normal path the method leaves here, so the HandleError block runs only after
            ' a raised error.
            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Only stores the two references. Nothing in the project changes until Execute runs,
        ''' although the list is declared ByRef.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByRef lstSlackConnections As List (Of FOXTechSlack.CSlackConnection))

            On Error GoTo HandleError

            mobjProject = objProject
            mlstSlackConnections = lstSlackConnections

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            ' Without this reset, a second Execute after an Undo would leave entries from the
            ' first run in the record, and the next Undo would delete them twice.
            mlstAddedSlackConnections.Clear()
            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstSlackConnections
                ' Only entries for which GetNextAvailableLetter returns a true value for their
                ' current letter are added and recorded. For example, with entries A and B where
                ' only A passes, only A is added, and a later Undo deletes A alone.
                If mobjProject.SlackConnections. _
                        GetNextAvailableLetter(objSlackConnection.Letter, "") Then
                    ' The object itself is handed to the collection. The entry in the project and
                    ' the entry in the record are therefore the same instance.
                    mobjProject.SlackConnections.AddSlackConnectionByObject(objSlackConnection)
                    ' Recorded only after the add call, so Undo targets exactly what this pass
                    ' tried to add.
                    mlstAddedSlackConnections.Add(objSlackConnection)
                End If
            Next objSlackConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' Every entry that Execute added is deleted by its Letter as read at undo time, so
            ' the objects' letters must match the ones they were added under.
            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstAddedSlackConnections
                mobjProject.SlackConnections.DeleteSlackConnection(objSlackConnection.Letter)
            Next objSlackConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        ''' <summary>
        ''' Both Slack command classes report the Slack connections view, so that list is shown
        ''' after an undo or redo.
        ''' </summary>
        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            GetView = genmViewCenterView.eViewSlackConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Reads the whole input list, not only the added record, so an entry that the letter check
        ''' skipped still appears in the selection.
        ''' </summary>
        Friend Function GetSelection() As List (Of String) _
            Implements IViewsCommand.GetSelection

            ' Created before the handler is armed. With Resume Next, an entry whose letter read
            ' fails is skipped and the rest still reach the returned list.
            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstSlackConnections
                lstSelection.Add(objSlackConnection.Letter)
            Next objSlackConnection

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSlackConnection_Delete Class"

    ''' <summary>
    ''' Undo entry for deleting one or more Slack connections. Execute removes them by letter, and
    ''' Undo adds the same objects back.
    ''' </summary>
    Friend Class CSlackConnection_Delete
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' The list object the caller passed. Its entries are the ones removed and later restored,
        ''' so changes the caller makes to it afterwards change what this command does.
        ''' </summary>
        Private mlstSlackConnection As List (Of FOXTechSlack.CSlackConnection)

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as a Slack delete for the undo machinery.
            ItemType = genmUndoItemType.eDeleteSlackConnection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Only stores references, so the deletion happens in Execute and not here.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByVal lstSlackConnection As List (Of FOXTechSlack.CSlackConnection))

            On Error GoTo HandleError

            mobjProject = objProject
            mlstSlackConnection = lstSlackConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            ' Each entry's letter must still name its entry in the project collection when this
            ' runs, because deletion goes by letter alone.
            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstSlackConnection
                mobjProject.SlackConnections.DeleteSlackConnection(objSlackConnection.Letter)
            Next objSlackConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' Undo re-adds the very objects that were deleted, in list order. They come back with
            ' whatever letter and fields they hold at that moment.
            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstSlackConnection
                mobjProject.SlackConnections.AddSlackConnectionByObject(objSlackConnection)
            Next objSlackConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            ' Reports the Slack connections view, so the restored or removed rows are shown there.
            GetView = genmViewCenterView.eViewSlackConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As List (Of String) _
            Implements IViewsCommand.GetSelection

            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            ' Lists the letters of all entries the command was built with, whether the last action
            ' was a delete or a restore.
            For Each objSlackConnection As FOXTechSlack.CSlackConnection In mlstSlackConnection
                lstSelection.Add(objSlackConnection.Letter)
            Next objSlackConnection

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSlackConnection_Edit Class"

    ''' <summary>
    ''' Undo entry for changing one Slack connection's letter, name, webhook URL and note. It keeps
    ''' both the old and the new values, so Execute and Undo are each one update call in opposite
    ''' directions.
    ''' </summary>
    Friend Class CSlackConnection_Edit
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' The Old fields are a snapshot taken in the constructor. They are the values Undo writes
        ''' back.
        ''' </summary>
        Private mstrOldLetter As String
        Private mstrOldSlackName As String
        Private mstrOldWebhookURL As String
        Private mstrOldNote As String
        ''' <summary>
        ''' The New fields are the values Execute writes. The letter may differ from the old one,
        ''' which renames the entry.
        ''' </summary>
        Private mstrNewLetter As String
        Private mstrNewSlackName As String
        Private mstrNewWebhookURL As String
        Private mstrNewNote As String
        ''' <summary>
        ''' Nothing until Execute looks the entry up again. Undo checks it to tell whether Execute
        ''' ran, and GetSelection reads its letter.
        ''' </summary>
        Private mobjSlackConnection As FOXTechSlack.CSlackConnection

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as a Slack edit for the undo machinery.
            ItemType = genmUndoItemType.eEditSlackConnection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Must be built while the connection still exists under strOldLetter, because the old
        ''' values are read from the collection here.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByVal strOldLetter As String, ByVal strNewLetter As String, _
            ByVal strSlackName As String, ByVal strWebhookURL As String, _
            ByVal strNote As String)

            Dim objSlackConnection As FOXTechSlack.CSlackConnection

            On Error GoTo HandleError

            mobjProject = objProject

            With objProject.SlackConnections
                ' Looks up the current entry by its old letter so that its fields can be copied
                ' before anything changes.
                objSlackConnection = .SlackConnection(strOldLetter)
                mstrOldLetter = strOldLetter
                mstrOldSlackName = objSlackConnection.SlackName
                mstrOldWebhookURL = objSlackConnection.WebhookURL
                mstrOldNote = objSlackConnection.Note
                ' Drops the local reference once the values are copied, so only the copied strings
                ' are kept.
                objSlackConnection = Nothing
            End With

            ' The new values are stored as given. They are not checked against the collection
            ' until Execute runs.
            mstrNewLetter = strNewLetter
            mstrNewSlackName = strSlackName
            mstrNewWebhookURL = strWebhookURL
            mstrNewNote = strNote

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            With mobjProject.SlackConnections
                ' Moves the entry from the old letter to the new one with the new fields. For
                ' example, old letter A and new letter B leave the entry under B after this call.
                .UpdateSlackConnection(mstrOldLetter, mstrNewLetter, _
                    mstrNewSlackName, mstrNewWebhookURL, mstrNewNote, True)
                ' Fetched by the new letter after the update. That is where the entry now lives,
                ' and a non-empty reference marks that Execute has run.
                mobjSlackConnection = .SlackConnection(mstrNewLetter)
            End With

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' If Execute never set the reference, Undo leaves the collection untouched.
            If Not mobjSlackConnection Is Nothing Then
                With mobjProject.SlackConnections
                    ' The same call as Execute with the letters swapped and the snapshot values.
                    ' Continuing the example, the entry under B goes back to A with its old name,
                    ' URL and note.
                    .UpdateSlackConnection(mstrNewLetter, mstrOldLetter, _
                        mstrOldSlackName, mstrOldWebhookURL, mstrOldNote, True)
                    ' Re-pointed at the entry under the old letter, so GetSelection reports the
                    ' old letter after an undo.
                    mobjSlackConnection = .SlackConnection(mstrOldLetter)
                End With
            End If

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            ' Reports the Slack connections view for both directions of the edit.
            GetView = genmViewCenterView.eViewSlackConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As System.Collections.Generic.List (Of String) _
            Implements IViewsCommand.GetSelection

            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            ' Reports the letter of the entry last looked up by Execute or Undo. That is the new
            ' letter after Execute and the old letter after Undo.
            lstSelection.Add(mobjSlackConnection.Letter)

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSQLConnection_Add Class"

    ''' <summary>
    ''' Undo entry for adding one SQL connection built from separate field values. Undo removes it
    ''' by its letter.
    ''' </summary>
    Friend Class CSQLConnection_Add
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' The letter the connection is added under. Undo and GetSelection use this stored string,
        ''' not the object's current letter.
        ''' </summary>
        Private mstrLetter As String
        Private mstrServer As String
        Private mvenmServerType As genmSQLServerType
        Private mvenmAuthType As genmSQLAuthenticationType
        Private mstrCredentialGUID As String
        Private mstrPort As String
        Private mstrDatabase As String
        Private mstrNote As String
        Private mstrTimeout As String
        ''' <summary>
        ''' Empty until the first Execute creates the connection. After that it holds the created
        ''' object, so a redo restores that same instance.
        ''' </summary>
        Private mobjSQLConnection As LandeZa.CSQLConnection = Nothing

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as a single SQL add for the undo machinery.
            ItemType = genmUndoItemType.eAddSQLConnection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Only stores the field values. The connection is created in Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByVal strLetter As String, ByVal strServer As String, _
            ByVal venmServerType As genmSQLServerType, _
            ByVal venmAuthType As genmSQLAuthenticationType, _
            ByVal strCredentialGUID As String, _
            ByVal strPort As String, ByVal strDatabase As String, _
            ByVal strNote As String, ByVal strTimeout As String)

            On Error GoTo HandleError

            mobjProject = objProject
            mstrLetter = strLetter
            mstrServer = strServer
            mvenmServerType = venmServerType
            mvenmAuthType = venmAuthType
            mstrCredentialGUID = strCredentialGUID
            mstrPort = strPort
            mstrDatabase = strDatabase
            mstrNote = strNote
            mstrTimeout = strTimeout

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            ' The first Execute builds a new connection from the stored fields, and any later
            ' Execute, as a redo, re-adds the object captured the first time.
            If mobjSQLConnection Is Nothing Then
                ' The collection's add method takes the port ahead of the authentication type,
                ' which is a different order from this class's constructor.
                mobjProject.SQLConnections.AddSQLConnection(mstrLetter, _
                    mstrServer, mvenmServerType, mstrPort, mvenmAuthType, _
                    mstrCredentialGUID, mstrDatabase, mstrNote, mstrTimeout)
                ' Captured by letter right after creation, so redo can re-add this instance
                ' instead of building a new one.
                mobjSQLConnection = mobjProject.SQLConnections.SQLConnection(mstrLetter)
            Else
                ' Redo path: re-adds the kept object, so any references held to it elsewhere still
                ' point at the live entry.
                mobjProject.SQLConnections.AddSQLConnectionByObject(mobjSQLConnection)
            End If

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' Deletes whatever entry currently sits under the construction-time letter.
            mobjProject.SQLConnections.DeleteSQLConnection(mstrLetter)

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            ' Both SQL command classes report the SQL connections view.
            GetView = genmViewCenterView.eViewSQLConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As System.Collections.Generic.List (Of String) _
            Implements IViewsCommand.GetSelection

            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            ' The selection is the single letter given at construction.
            lstSelection.Add(mstrLetter)

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSQLConnection_AddMultiple Class"

    ''' <summary>
    ''' Undo entry for adding a batch of SQL connections at once. The list is kept by reference, not
    ''' copied, so later changes to the caller's list change what this command acts on. Undo acts
    ''' on the connections the last Execute added.
    ''' </summary>
    Friend Class CSQLConnection_AddMultiple
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose SQLConnections collection this command changes.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' Candidate SQL connections to add, as handed in by the caller.
        ''' </summary>
        Private mlstSQLConnections As List (Of LandeZa.CSQLConnection)
        ''' <summary>
        ''' Emptied at the start of each Execute, so a redo rebuilds this record rather than growing
        ''' it.
        ''' </summary>
        Private mlstAddedSQLConnections As New List (Of LandeZa.CSQLConnection)

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as a batch SQL add for the undo machinery.
            ItemType = genmUndoItemType.eAddMultipleSQLConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Only stores references. The project is unchanged until Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByRef lstSQLConnections As List (Of LandeZa.CSQLConnection))

            On Error GoTo HandleError

            mobjProject = objProject
            mlstSQLConnections = lstSQLConnections

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            ' Starts each run with an empty record, so Undo never deletes entries left over from
            ' an earlier pass.
            mlstAddedSQLConnections.Clear()
            For Each objSQLConnection As LandeZa.CSQLConnection In mlstSQLConnections
                ' An entry is added and recorded only when GetNextAvailableLetter returns a true
                ' value for its current letter. Entries that fail the check are left out of both
                ' the project and the record.
                If mobjProject.SQLConnections. _
                        GetNextAvailableLetter(objSQLConnection.Letter, "") Then
                    ' The collection receives the object itself, so the added entry and the
                    ' recorded one are the same instance.
                    mobjProject.SQLConnections.AddSQLConnectionByObject(objSQLConnection)
                    mlstAddedSQLConnections.Add(objSQLConnection)
                End If
            Next objSQLConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' Every entry that Execute added is deleted by its Letter as read at undo time.
            For Each objSQLConnection As LandeZa.CSQLConnection In mlstAddedSQLConnections
                mobjProject.SQLConnections.DeleteSQLConnection(objSQLConnection.Letter)
            Next objSQLConnection

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            ' Reports the SQL connections view so that the batch is shown after an undo or redo.
            GetView = genmViewCenterView.eViewSQLConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As List (Of String) _
            Implements IViewsCommand.GetSelection

            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            ' Built from the full input list, so entries skipped by Execute's letter check are
            ' still selected.
            For Each objSQLConnection As LandeZa.CSQLConnection In mlstSQLConnections
                lstSelection.Add(objSQLConnection.Letter)
            Next objSQLConnection

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSQLConnection_Edit Class"

    ''' <summary>
    ''' Undo entry for changing every stored field of one SQL connection, its letter included. The
    ''' old and new sets of values are replayed through the same update call in opposite directions.
    ''' </summary>
    Friend Class CSQLConnection_Edit
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' The Old fields are copied from the live entry in the constructor and written back by
        ''' Undo.
        ''' </summary>
        Private mstrOldLetter As String
        Private mstrOldServer As String
        Private mvenmOldServerType As genmSQLServerType
        Private mvenmOldAuthType As genmSQLAuthenticationType
        Private mstrOldCredentialGUID As String
        Private mstrOldPort As String
        Private mstrOldDatabase As String
        Private mstrOldNote As String
        Private mstrOldTimeout As String
        ''' <summary>
        ''' The New fields are the values Execute writes. A new letter that differs from the old one
        ''' renames the entry.
        ''' </summary>
        Private mstrNewLetter As String
        Private mstrNewServer As String
        Private mvenmNewServerType As genmSQLServerType
        Private mvenmNewAuthType As genmSQLAuthenticationType
        Private mstrNewCredentialGUID As String
        Private mstrNewPort As String
        Private mstrNewDatabase As String
        Private mstrNewNote As String
        Private mstrNewTimeout As String

        ''' <summary>
        ''' Empty until Execute looks the entry up. Undo uses it to tell whether Execute ran, and
        ''' GetSelection reads its letter.
        ''' </summary>
        Private mobjSQLConnection As LandeZa.CSQLConnection

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as an SQL edit for the undo machinery.
            ItemType = genmUndoItemType.eEditSQLConnection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        ''' <summary>
        ''' Must be built while the connection still lives under strOldLetter. Its current values
        ''' are snapshotted here, and strCredential is kept as the new credential GUID.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, _
            ByVal strOldLetter As String, ByVal strNewLetter As String, _
            ByVal strServer As String, _
            ByVal venmServerType As genmSQLServerType, _
            ByVal venmAuthType As genmSQLAuthenticationType, _
            ByVal strCredential As String, _
            ByVal strPort As String, ByVal strDatabase As String, _
            ByVal strNote As String, ByVal strTimeout As String)

            Dim objSQLConnection As LandeZa.CSQLConnection

            On Error GoTo HandleError

            mobjProject = objProject

            With objProject.SQLConnections
                ' Reads the live entry by its old letter so that every field can be copied before
                ' the edit happens.
                objSQLConnection = .SQLConnection(strOldLetter)
                mstrOldLetter = strOldLetter
                mstrOldServer = objSQLConnection.Server
                mvenmOldServerType = objSQLConnection.ServerType
                mvenmOldAuthType = objSQLConnection.AuthType
                mstrOldCredentialGUID = objSQLConnection.CredentialGUID
                mstrOldPort = objSQLConnection.Port
                mstrOldDatabase = objSQLConnection.Database
                mstrOldNote = objSQLConnection.Note
                mstrOldTimeout = objSQLConnection.Timeout
                ' Only the copied values are kept past this point, not the object itself.
                objSQLConnection = Nothing
            End With

            mstrNewLetter = strNewLetter
            mstrNewServer = strServer
            mvenmNewServerType = venmServerType
            mvenmNewAuthType = venmAuthType
            mstrNewCredentialGUID = strCredential
            mstrNewPort = strPort
            mstrNewDatabase = strDatabase
            mstrNewNote = strNote
            mstrNewTimeout = strTimeout

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Execute() _
            Implements ICommand.Execute

            On Error GoTo HandleError

            With mobjProject.SQLConnections
                ' Passes the port ahead of the server and authentication types, following the
                ' collection method's order and not this constructor's order.
                .UpdateSQLConnection(mstrOldLetter, mstrNewLetter, _
                    mstrNewServer, mvenmNewServerType, mstrNewPort, _
                    mvenmNewAuthType, mstrNewCredentialGUID, _
                    mstrNewDatabase, mstrNewNote, mstrNewTimeout, True)
                ' Re-read by the new letter, where the entry now lives. The reference also marks
                ' that Execute has run.
                mobjSQLConnection = .SQLConnection(mstrNewLetter)
            End With

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Sub Undo() _
            Implements ICommand.Undo

            On Error GoTo HandleError

            ' Undo does nothing unless Execute has set the reference.
            If Not mobjSQLConnection Is Nothing Then
                With mobjProject.SQLConnections
                    ' Letters are swapped and the snapshot values are used. For example, an edit
                    ' from S1 to S2 becomes an update from S2 back to S1 with the original server,
                    ' port, database, note and timeout.
                    .UpdateSQLConnection(mstrNewLetter, mstrOldLetter, _
                        mstrOldServer, mvenmOldServerType, mstrOldPort, _
                        mvenmOldAuthType, mstrOldCredentialGUID, _
                        mstrOldDatabase, mstrOldNote, mstrOldTimeout, True)
                    ' Now points at the entry under the old letter, so GetSelection reports that
                    ' letter after an undo.
                    mobjSQLConnection = .SQLConnection(mstrOldLetter)
                End With
            End If

            On Error Resume Next
            Exit Sub

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Sub

        Friend Function GetView() As FOXEnum.genmViewCenterView _
            Implements IViewsCommand.GetView

            On Error GoTo HandleError

            ' Reports the SQL connections view for both directions of the edit.
            GetView = genmViewCenterView.eViewSQLConnections

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

        Friend Function GetSelection() As System.Collections.Generic. _
            List (Of String) Implements IViewsCommand.GetSelection

            Dim lstSelection As New List (Of String)

            On Error GoTo HandleError

            ' Reports the letter of the entry last looked up by Execute or Undo.
            lstSelection.Add(mobjSQLConnection.Letter)

            Return lstSelection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

#Region "CSQLConnection_Delete Class"

    Partial Friend Class CSQLConnection_Delete
        Implements IViewsCommand

        ''' <summary>
        ''' Project whose SQLConnections collection this delete acts on.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' The SQL connections covered by this delete entry, as a list of objects.
        ''' </summary>
        Private mlstSQLConnections As List (Of LandeZa.CSQLConnection)

        Friend Function ItemType() As FOXEnum.genmUndoItemType _
            Implements ICommand.ItemType

            On Error GoTo HandleError

            ' Tags this entry as an SQL delete for the undo machinery.
            ItemType = genmUndoItemType.eDeleteSQLConnection

            On Error Resume Next
            Exit Function

            HandleError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next

        End Function

    End Class

#End Region

End Class
