' Undo/redo command objects for a project's email accounts and emulator connections, nested in the
' partial CCommand class and keyed everywhere by a letter string. Each command stores what it
' needs when it is built. Execute applies the change through the project's EmailAccounts or
' EmulatorConnections collection, and Undo reverses it, so the caller must run Execute before Undo
' and may run Execute again to redo. The IViewsCommand members return an undo item tag, the view
' to show and the letters to select. Every method logs errors through MyPrintErr and then resumes
' at the next statement, so one failing step does not stop the rest of that method.
Option Strict On
Option Explicit On

Imports FOXDiag
Imports FOXEnum
Imports GalvaTor
Imports FOXTechHllapi

Partial Public Class CCommand
    Implements IDisposable

#Region "CEmailAccount_Add"

    ''' <summary>
    ''' Command that adds one email account built from field values. The first Execute creates the
    ''' account and keeps the resulting object. A redo after Undo re-adds that same object instead
    ''' of building a new one.
    ''' </summary>
    Friend Class CEmailAccount_Add
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Key of the new account. Execute uses it to look up the created object, Undo uses it to
        ''' delete, and GetSelection reports it.
        ''' </summary>
        Private mstrEmailLetter As String
        ''' <summary>
        ''' Holds the value the constructor receives as strCredentialGUID. It is passed through to
        ''' AddEmailAccount unchanged.
        ''' </summary>
        Private mstrCredential As String
        Private mblnReqAuth As Boolean
        Private mvenmPurpose As genmEmailAccountPurpose
        Private mstrName As String
        Private mstrSMTPServer As String
        ''' <summary>
        ''' Ports are kept as strings and handed to the collection as given. No parsing or range
        ''' check happens here.
        ''' </summary>
        Private mstrSMTPPort As String
        Private mblnSMTPUseSSL As Boolean
        Private mstrIMAPServer As String
        Private mstrIMAPPort As String
        Private mblnIMAPUseSSL As Boolean
        Private mstrNote As String

        ''' <summary>
        ''' Stays Nothing until the first Execute. Whether it is set decides if Execute creates a
        ''' new account or re-adds an existing object.
        ''' </summary>
        Private mobjEmailAccount As CEmailAccount = Nothing

        ''' <summary>
        ''' Constant tag for this command kind. If the handler ever runs, the function returns the
        ''' enum's default value.
        ''' </summary>
        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmailAccountAdd

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Only copies the arguments. The project is not touched until Execute runs.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strEmailLetter As String, ByVal strCredentialGUID As String, ByVal blnReqAuth As Boolean, ByVal venmPurpose As genmEmailAccountPurpose, _
                       ByVal strName As String, ByVal strSMTPServer As String, ByVal strSMTPPort As String, ByVal blnSMTPSSL As Boolean, _
                       ByVal strIMAPServer As String, ByVal strIMAPPort As String, ByVal blnIMAPSSL As Boolean, ByVal strNote As String)
            On Error GoTo ErrorHandler
            mobjProject = objProject
            mstrEmailLetter = strEmailLetter
            mstrCredential = strCredentialGUID
            mblnReqAuth = blnReqAuth
            mvenmPurpose = venmPurpose
            mstrName = strName
            mstrSMTPServer = strSMTPServer
            mstrSMTPPort = strSMTPPort
            mblnSMTPUseSSL = blnSMTPSSL
            mstrIMAPServer = strIMAPServer
            mstrIMAPPort = strIMAPPort
            mblnIMAPUseSSL = blnIMAPSSL
            mstrNote = strNote

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler

            ' Example: Execute, Undo, Execute. The first call takes this branch and creates the
            ' account from the fields. Undo deletes it by letter. The second call takes the Else
            ' branch and re-adds the cached object, so the account comes back as it stood when it
            ' was deleted.
            If mobjEmailAccount Is Nothing Then
                Call mobjProject.EmailAccounts.AddEmailAccount(mstrEmailLetter, mstrCredential, mblnReqAuth, mvenmPurpose, mstrName, mstrSMTPServer, mstrSMTPPort, mblnSMTPUseSSL, mstrIMAPServer, mstrIMAPPort, mblnIMAPUseSSL, mstrNote)
                ' The lookup comes after the add, so the cached object is the instance the
                ' collection now holds. Later redos re-add this instance.
                mobjEmailAccount = mobjProject.EmailAccounts.EmailAccount(mstrEmailLetter)
            Else
                ' The stored field values are not reused here. Any change made to the object
                ' between Undo and redo is what gets restored.
                Call mobjProject.EmailAccounts.AddEmailAccountByObject(mobjEmailAccount)
            End If

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler

            ' Deletes by the stored letter rather than by the cached object. The same call
            ' therefore undoes both the create path and the re-add path, as long as the account
            ' still sits under that letter.
            Call mobjProject.EmailAccounts.DeleteEmailAccount(mstrEmailLetter)

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            ' Views for every email-account command point at the sender-accounts view.
            GetView = genmViewCenterView.gintViewEmailSenderAccounts

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
        ''' <summary>
        ''' Builds a one-item list from the constructor's letter. It gives the same result before
        ''' and after Execute.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler
            Dim lstObjects As New List(Of String)

            lstObjects.Add(mstrEmailLetter)
            GetSelection = lstObjects

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region

#Region "CEmailAccount_AddMultiple"

    ''' <summary>
    ''' Adds a batch of existing account objects. The list is kept by reference, not copied.
    ''' Execute and GetSelection walk it again, so later changes the caller makes to the list
    ''' change what they act on. Undo walks only the accounts the last Execute added.
    ''' </summary>
    Friend Class CEmailAccount_AddMultiple
        Implements IViewsCommand

        Private mobjProject As CProject
        Private mlstEmailAccounts As List(Of CEmailAccount)
        ''' <summary>
        ''' Records only the accounts the latest Execute actually added. Undo deletes just these.
        ''' </summary>
        Private mlstAddedEmailAccounts As New List(Of CEmailAccount)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmailAccountAddMultiple

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Stores the caller's list. ByRef changes nothing here because only the reference is kept.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByRef lstEmailAccounts As List(Of CEmailAccount))
            On Error GoTo ErrorHandler
            mobjProject = objProject
            mlstEmailAccounts = lstEmailAccounts

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' Cleared on each run so a redo does not stack entries from the earlier run. Example:
            ' with three accounts where two pass the check, the list holds exactly those two, and
            ' Undo deletes two letters.
            mlstAddedEmailAccounts.Clear()
            For Each objAccount As CEmailAccount In mlstEmailAccounts
                ' An account for which this returns False is skipped but stays in the list. Undo
                ' leaves its letter alone, and GetSelection still lists it.
                Dim blnFound As Boolean = mobjProject.EmailAccounts.GetNextAvailableLetter(objAccount.Letter)
                If blnFound Then
                    ' Added first and recorded second, so the undo list mirrors what went into the
                    ' collection.
                    mobjProject.EmailAccounts.AddEmailAccountByObject(objAccount)
                    mlstAddedEmailAccounts.Add(objAccount)
                End If
            Next

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            ' Letter is read when Undo runs, so whatever each added object holds after Execute
            ' is the letter that gets deleted.
            For Each objEmailAccount In mlstAddedEmailAccounts
                ' Deletes in the order the accounts were added.
                mobjProject.EmailAccounts.DeleteEmailAccount(objEmailAccount.Letter)
            Next

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            ' Shares the view target of the other email-account commands.
            GetView = genmViewCenterView.gintViewEmailSenderAccounts

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Letters are read from the input list each time this runs. Order and contents follow that
        ''' list as it stands at call time.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler
            Dim lstObjects As New List(Of String)

            For Each objEmailAccount In mlstEmailAccounts
                lstObjects.Add(objEmailAccount.Letter)
            Next

            Return lstObjects

            Exit Function
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

    End Class
#End Region

#Region "CEmailAccount_Edit"

    ''' <summary>
    ''' Command that rewrites an existing email account, possibly under a new letter. It snapshots
    ''' the old values at construction and applies the new ones in Execute. Undo reapplies the
    ''' snapshot.
    ''' </summary>
    Friend Class CEmailAccount_Edit
        Implements IViewsCommand

        Private mobjProject As CProject

        ''' <summary>
        ''' Execute finds the account by this letter, and Undo moves the account back to it.
        ''' </summary>
        Private mstrOldLetter As String
        Private mstrOldCredential As String
        Private mblnOldReqAuth As Boolean
        Private mvenmOldPurpose As genmEmailAccountPurpose
        Private mstrOldDisplayName As String
        Private mstrOldSMTPServer As String
        Private mstrOldSMTPPort As String
        Private mblnOldSMTPSSL As Boolean
        Private mstrOldIMAPServer As String
        Private mstrOldIMAPPort As String
        Private mblnOldIMAPSSL As Boolean
        Private mstrOldNote As String

        ''' <summary>
        ''' Execute gives the account this letter. It may equal the old letter, in which case the
        ''' update stays under the same key.
        ''' </summary>
        Private mstrNewLetter As String
        Private mstrNewCredential As String
        Private mblnNewReqAuth As Boolean
        Private mvenmNewPurpose As genmEmailAccountPurpose
        Private mstrNewDisplayName As String
        Private mstrNewSMTPServer As String
        Private mstrNewSMTPPort As String
        Private mblnNewSMTPSSL As Boolean
        Private mstrNewIMAPServer As String
        Private mstrNewIMAPPort As String
        Private mblnNewIMAPSSL As Boolean
        Private mstrNewNote As String

        ''' <summary>
        ''' Set by Execute and refreshed by Undo. It tells Undo that Execute has run and supplies
        ''' GetSelection with the account's current letter.
        ''' </summary>
        Private mobjEmailAccount As CEmailAccount

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmailAccountEdit

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' The account under strOldLetter must exist when the command is built. The old values are
        ''' read now, not when Execute runs, so the command should be created before the account is
        ''' changed elsewhere.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strOldLetter As String, ByVal strNewLetter As String, ByVal strCredential As String, ByVal blnReqAuth As Boolean, ByVal venmPurpose As genmEmailAccountPurpose,
                        ByVal strDisplayName As String, ByVal strSMTPServer As String, ByVal strSMTPPort As String, ByVal blnSMTPSSL As Boolean,
                        ByVal strIMAPServer As String, ByVal strIMAPPort As String, ByVal blnIMAPSSL As Boolean, ByVal strNote As String)
            On Error GoTo ErrorHandler
            mobjProject = objProject

            ' The With block looks the account up once and reads every old field from that one
            ' instance.
            With objProject.EmailAccounts.EmailAccount(strOldLetter)
                mstrOldLetter = strOldLetter
                mstrOldCredential = .Credential
                mblnOldReqAuth = .RequireAuth
                mvenmOldPurpose = .Purpose
                mstrOldDisplayName = .DisplayName
                mstrOldSMTPServer = .SMTPServer
                mstrOldSMTPPort = .SMTPPort
                mblnOldSMTPSSL = .SMTPSSL
                mstrOldIMAPServer = .IMAPServer
                mstrOldIMAPPort = .IMAPPort
                mblnOldIMAPSSL = .IMAPSSL
                mstrOldNote = .Note
            End With

            mstrNewLetter = strNewLetter
            mstrNewCredential = strCredential
            mblnNewReqAuth = blnReqAuth
            mvenmNewPurpose = venmPurpose
            mstrNewDisplayName = strDisplayName
            mstrNewSMTPServer = strSMTPServer
            mstrNewSMTPPort = strSMTPPort
            mblnNewSMTPSSL = blnSMTPSSL
            mstrNewIMAPServer = strIMAPServer
            mstrNewIMAPPort = strIMAPPort
            mblnNewIMAPSSL = blnIMAPSSL
            mstrNewNote = strNote

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' The first letter finds the account and the second becomes its letter afterwards.
            ' Example: old "B", new "D". Execute updates the account found under B and files it
            ' under D, and Undo later finds it under D and sets it back to B with the snapshot
            ' values.
            Call mobjProject.EmailAccounts.UpdateEmailAccount(mstrOldLetter, mstrNewLetter, mstrNewCredential, mblnNewReqAuth, mvenmNewPurpose, mstrNewDisplayName, mstrNewSMTPServer, mstrNewSMTPPort, mblnNewSMTPSSL, mstrNewIMAPServer, mstrNewIMAPPort, mblnNewIMAPSSL, mstrNewNote)
            ' Fetched under the new letter because that is where the account lives after the
            ' update.
            mobjEmailAccount = mobjProject.EmailAccounts.EmailAccount(mstrNewLetter)

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            ' Guarded on the cached object, so Undo does nothing if Execute has not run.
            If Not mobjEmailAccount Is Nothing Then
                ' Same call as Execute with the letters swapped and the snapshot values passed, so
                ' the new letter is the lookup key and the old letter becomes the target.
                Call mobjProject.EmailAccounts.UpdateEmailAccount(mstrNewLetter, mstrOldLetter, mstrOldCredential, mblnOldReqAuth, mvenmOldPurpose, mstrOldDisplayName, mstrOldSMTPServer, mstrOldSMTPPort, mblnOldSMTPSSL, mstrOldIMAPServer, mstrOldIMAPPort, mblnOldIMAPSSL, mstrOldNote)
                ' Re-fetched under the restored letter, so GetSelection after Undo reports the old
                ' letter.
                mobjEmailAccount = mobjProject.EmailAccounts.EmailAccount(mstrOldLetter)
            End If

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            GetView = genmViewCenterView.gintViewEmailSenderAccounts

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        ''' <summary>
        ''' Reads the letter from the cached object, so the result follows whichever of Execute or
        ''' Undo ran last: the new letter after Execute, the old one after Undo.
        ''' </summary>
        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler
            Dim lstObjects As New List(Of String)

            lstObjects.Add(mobjEmailAccount.Letter)
            Return lstObjects

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region

#Region "CEmailAccount_Delete"

    ''' <summary>
    ''' Command that removes a set of existing email accounts. Execute deletes each one by its
    ''' letter, and Undo re-adds the same objects, which keeps their state as it was when they were
    ''' deleted.
    ''' </summary>
    Friend Class CEmailAccount_Delete
        Implements IViewsCommand

        Private mobjProject As CProject
        ''' <summary>
        ''' Passing the list ByVal copies only the reference. The stored list is the caller's own,
        ''' so later changes to it alter what Execute, Undo and GetSelection act on.
        ''' </summary>
        Private mlstEmailAccounts As List(Of CEmailAccount)

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmailAccountDelete

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Sub New(ByVal objProject As CProject, ByVal lstEmailAccounts As List(Of CEmailAccount))
            On Error GoTo ErrorHandler
            mobjProject = objProject
            mlstEmailAccounts = lstEmailAccounts

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' The letter is read from each object when Execute runs and deletes follow list order.
            For Each objAccount As CEmailAccount In mlstEmailAccounts
                mobjProject.EmailAccounts.DeleteEmailAccount(objAccount.Letter)
            Next
            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            ' Re-adds every object in the list, in list order, with no check of whether its delete
            ' succeeded.
            For Each objAccount As CEmailAccount In mlstEmailAccounts
                mobjProject.EmailAccounts.AddEmailAccountByObject(objAccount)
            Next

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            GetView = genmViewCenterView.gintViewEmailSenderAccounts

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler
            ' Returns the letters of all listed accounts, read at call time.
            Dim lstObjects As New List(Of String)

            For Each objAccount In mlstEmailAccounts
                lstObjects.Add(objAccount.Letter)
            Next

            Return lstObjects

            Exit Function
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region

    '------------------------------------------------------------------------------------------------------------------------
#Region "CEmulator_AddConnection"

    ''' <summary>
    ''' Command that adds one emulator connection. It follows the same create-then-cache pattern as
    ''' the single email-account add: the first Execute builds the connection from fields, and a
    ''' redo re-adds the cached object.
    ''' </summary>
    Friend Class CEmulator_AddConnection
        Implements IViewsCommand

        Private mobjProject As CProject
        Private mstrLetter As String
        Private mvenmEmulator As genmEmulatorType
        Private mvenmHost As genmHostType
        Private mstrShortName As String
        Private mstrNote As String


        ''' <summary>
        ''' Stays Nothing until the first Execute. It selects between creating the connection and
        ''' re-adding this object.
        ''' </summary>
        Private mobjEmulatorConnection As CEmulatorConnection

        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmulatorAddConnection

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function


        ''' <summary>
        ''' Only stores the arguments. The project's connection collection is first touched in
        ''' Execute.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByVal strLetter As String, ByVal venmEmulator As genmEmulatorType, ByVal venmHost As genmHostType, ByVal strShortName As String, ByVal strNote As String)
            On Error GoTo ErrorHandler
            mobjProject = objProject
            mstrLetter = strLetter
            mvenmEmulator = venmEmulator
            mvenmHost = venmHost
            mstrShortName = strShortName
            mstrNote = strNote

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' Example: Execute, Undo, Execute. The first call creates the connection from the
            ' fields and caches it, Undo deletes it by letter, and the third call re-adds the
            ' cached object.
            If mobjEmulatorConnection Is Nothing Then
                Call mobjProject.EmulatorConnections.AddEmulatorConnection(mstrLetter, mvenmEmulator, mvenmHost, mstrShortName, mstrNote)
                ' The lookup follows the add so the cached object is the one the collection holds.
                mobjEmulatorConnection = mobjProject.EmulatorConnections.EmulatorConnection(mstrLetter)
            Else
                Call mobjProject.EmulatorConnections.AddEmulatorConnectionByObject(mobjEmulatorConnection)
            End If

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            ' Deletes by the stored letter, which undoes either Execute path while the connection
            ' keeps that letter.
            Call mobjProject.EmulatorConnections.DeleteEmulatorConnection(mstrLetter)

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            ' Connection commands point at the emulator-connections view.
            GetView = genmViewCenterView.gintViewEmulatorConnections

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function

        Friend Function GetSelection() As List(Of String) Implements IViewsCommand.GetSelection
            On Error GoTo ErrorHandler
            Dim lstObjects As New List(Of String)

            ' One-item list from the constructor's letter, the same before and after Execute.
            lstObjects.Add(mstrLetter)
            Return lstObjects

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class

#End Region

#Region "CEmulator_AddMultipleConnections"
    Partial Friend Class CEmulator_AddMultipleConnections
        Implements IViewsCommand

        ''' <summary>
        ''' Adds a batch of existing connection objects. The list is kept by reference as given, and
        ''' Execute walks that same list. Undo walks only the connections the last Execute added.
        ''' </summary>
        Private mobjProject As CProject
        ''' <summary>
        ''' The caller's list itself, which Execute walks each time it runs.
        ''' </summary>
        Private mlstEmulatorConnections As List(Of CEmulatorConnection)
        ''' <summary>
        ''' Filled by Execute with only the connections it actually added. Undo deletes just these.
        ''' </summary>
        Private mlstAddedEmulatorConnections As New List(Of CEmulatorConnection)


        Friend Function ItemType() As genmUndoItemType Implements ICommand.ItemType
            On Error GoTo ErrorHandler
            ItemType = genmUndoItemType.gintUndoEmulatorAddMultipleConnections

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function


        ''' <summary>
        ''' Keeps the reference passed in. ByRef has no further effect because the parameter is not
        ''' reassigned.
        ''' </summary>
        Friend Sub New(ByVal objProject As CProject, ByRef lstEmulatorConnections As List(Of CEmulatorConnection))
            On Error GoTo ErrorHandler
            mobjProject = objProject
            mlstEmulatorConnections = lstEmulatorConnections

            Exit Sub
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Execute() Implements ICommand.Execute
            On Error GoTo ErrorHandler
            ' Reset on each run so a redo does not keep entries from an earlier Execute. Undo then
            ' matches only the latest run.
            mlstAddedEmulatorConnections.Clear()
            For Each objEmulatorConnection In mlstEmulatorConnections
                ' A connection for which this returns False is not added but stays in the list.
                ' Undo leaves its letter alone.
                If mobjProject.EmulatorConnections.GetNextAvailableLetter(objEmulatorConnection.Letter) Then
                    ' Added first and recorded second, so the undo list mirrors the collection's
                    ' additions in order.
                    mobjProject.EmulatorConnections.AddEmulatorConnectionByObject(objEmulatorConnection)
                    mlstAddedEmulatorConnections.Add(objEmulatorConnection)
                End If

            Next

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Sub Undo() Implements ICommand.Undo
            On Error GoTo ErrorHandler
            ' Each letter is read at Undo time, so a connection's letter after Execute is the one
            ' that gets deleted.
            For Each objEmulatorConnection As CEmulatorConnection In mlstAddedEmulatorConnections
                mobjProject.EmulatorConnections.DeleteEmulatorConnection(objEmulatorConnection.Letter)
            Next

            Exit Sub
ErrorHandler:
            Dim lngError As Integer = Err.Number
            Dim strError As String = Err.Description
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Sub

        Friend Function GetView() As genmViewCenterView Implements IViewsCommand.GetView
            On Error GoTo ErrorHandler
            ' Shares the connections view with the single-add command.
            GetView = genmViewCenterView.gintViewEmulatorConnections

            Exit Function
ErrorHandler:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Function
    End Class
#End Region


End Class
