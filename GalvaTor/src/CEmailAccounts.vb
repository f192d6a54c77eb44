Option Strict On
Option Explicit On
Imports FOXCore
Imports FOXEnum
Imports FOXDiag
Imports FOXCollection

Public Class CEmailAccounts
    Inherits CGeneric_Collection

    Private mobjDiag As CDiag
    Private mobjDirty As CDirty
    Private mobjPublish As CPublish
    Private mobjCore As CCore
    Private mobjRunSettings As CRunSettings
    Private mobjCredentials As CCredentials

    Public Event EmailAccountAdded(objEmailAccount As CEmailAccount)
    Public Event EmailAccountChanged(objEmailAccount As CEmailAccount, strOldLetter As String)
    Public Event EmailAccountDeleted(strLetter As String)
    Public Event EmailAccountsFinishedLoading()
    Public Event HighlightEmailAccountEvent(strEmailGUID As String)
    Public Event PromptForCommonFolders(ByRef objEmailAccount As CEmailAccount, lstFolderNames As List(Of String))

    Public Property Core As CCore
        Get
            Return mobjCore
        End Get
        Set(value As CCore)
            mobjCore = value
        End Set
    End Property

    Public Property Credentials As CCredentials
        Get
            Return mobjCredentials
        End Get
        Set(value As CCredentials)
            mobjCredentials = value

            ' Pushed to every account already present. Accounts added later get it in
            ' AddEmailAccountByObject.
            For Each objEmailAccount As CEmailAccount In Me
                objEmailAccount.Credentials = value
            Next
        End Set
    End Property

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value

            ' Pushed to every account already present. Accounts added later get it in
            ' AddEmailAccountByObject.
            For Each objEmailAccount As CEmailAccount In Me
                objEmailAccount.Diag = value
            Next
        End Set
    End Property

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(value As CDirty)
            mobjDirty = value
        End Set
    End Property

    Default Public ReadOnly Property EmailAccount(intPositionIndex As Integer) As CEmailAccount
        Get
            ' A missing position gives Nothing rather than an error, so callers must test for
            ' Nothing.
            If MyBase.ItemExists(intPositionIndex) = True Then
                Return DirectCast(MyBase.ItemByIndex(intPositionIndex), CEmailAccount)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Public ReadOnly Property EmailAccount(strEmailLetter As String) As CEmailAccount
        Get
            ' A missing letter gives Nothing rather than an error, so callers must test for
            ' Nothing.
            If MyBase.ItemExists(strEmailLetter) = True Then
                Return DirectCast(MyBase.ItemByKey(strEmailLetter), CEmailAccount)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Item(intPositionIndex As Integer) As CEmailAccount
        Get
            If MyBase.ItemExists(intPositionIndex) = True Then
                Return DirectCast(MyBase.ItemByIndex(intPositionIndex), CEmailAccount)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ItemByStrKey(strKey As String) As CEmailAccount
        Get
            If MyBase.ItemExists(strKey) = True Then
                Return DirectCast(MyBase.ItemByKey(strKey), CEmailAccount)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(value As CPublish)
            mobjPublish = value
        End Set
    End Property

    Public Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set(value As CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    Public Function AddEmailAccount(strLetter As String, strCredential As String, blnReqAuth As Boolean,
                                    venmPurpose As genmEmailAccountPurpose, strDisplayName As String,
                                    strSMTPServer As String, strSMTPPort As String, blnSMTPSSL As Boolean,
                                    strIMAPServer As String, strIMAPPort As String, blnIMAPSSL As Boolean,
                                    strNote As String) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        Dim objEmailAccount As CEmailAccount = Nothing

        On Error GoTo Err_Handler

        AddEmailAccount = False

        objEmailAccount = New CEmailAccount

        With objEmailAccount
            .Diag = mobjDiag
            .Letter = strLetter
            .Credential = strCredential
            .RequireAuth = blnReqAuth
            .Purpose = venmPurpose
            .DisplayName = strDisplayName
            .SMTPServer = strSMTPServer
            .SMTPPort = strSMTPPort
            .SMTPSSL = blnSMTPSSL
            .IMAPServer = strIMAPServer
            .IMAPPort = strIMAPPort
            .IMAPSSL = blnIMAPSSL
            .Note = strNote
        End With

        '   Add the new EmailAccount object to the collection:
        If AddEmailAccountByObject(objEmailAccount:=objEmailAccount, blnIgnoreFolders:=False, blnPromptForFolders:=True) = False Then GoTo Exit_Function

        ' Reached only when AddEmailAccountByObject reports success. That call prompts for common
        ' folders when none are found.
        AddEmailAccount = True

Exit_Function:

        On Error Resume Next

        objEmailAccount = Nothing

Exit Function

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    Public Function AddEmailAccountByObject(objEmailAccount As CEmailAccount,
                                            Optional blnIgnoreFolders As Boolean = False,
                                            Optional blnPromptForFolders As Boolean = False) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString
        Dim strFolderBaseName As String = String.Empty

        On Error GoTo Err_Handler

        ' Errors go to Err_Handler, which logs them and resumes at the next statement. Later steps
        ' still run, and the function can still return True.
        AddEmailAccountByObject = False

        With objEmailAccount
            ' Diag and Credentials are set before the add so every account shares the collection's
            ' instances, as the Diag and Credentials setters do for accounts already present.
            .Diag = mobjDiag
            .Credentials = mobjCredentials
            If mobjRunSettings IsNot Nothing Then
                .RunSettings = mobjRunSettings
            Else
                ' A missing RunSettings is only traced. The account is still added without it.
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod,
                                              "FAILED to pass a reference to RunSettings into the CEmailAccount object! mobjRunSettings is NOTHING!",
                                                0, 0, True, genmTraceLineColor.Error, True, False, -1)
                    End If
                End If
            End If

            ' The key is the account's Letter, so Letter must be set before this call.
            Add(objEmailAccount, objEmailAccount.Letter)

            strFolderBaseName = String.Empty

            If blnIgnoreFolders = False Then
                Dim lstSpecialFolderNames As New List(Of String)
                Dim blnFoundCommonFolders As Boolean = .GetCommonFolders(False, strFolderBaseName, lstSpecialFolderNames)
                If blnPromptForFolders = True Then
                    If blnFoundCommonFolders = False Then
                        ' Prompt only when the caller asked for it and no common folders were
                        ' found. The handler receives the folder names collected by the search.
                        RaiseEvent PromptForCommonFolders(objEmailAccount, lstSpecialFolderNames)
                    End If
                End If
            End If

            ' Raised whether or not folders were found or a prompt was shown.
            RaiseEvent EmailAccountAdded(objEmailAccount)

        End With

        '   Mark the EmailAccount collection object as being dirty:
        mobjDirty.Dirty = True
        ' mobjDirty and mobjPublish must be assigned before any account is added.
        mobjPublish.RequiresPublishing = True

        AddEmailAccountByObject = True

Exit_Function:

Exit Function

Err_Handler:

        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod,
                                                                   lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    Public Overrides Sub Clear()

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ' Unlike DeleteAllEmailAccounts, this raises no events and does not mark the settings
        ' dirty.
        MyBase.Clear()

Exit_Function:

        On Error Resume Next

Exit Sub

Err_Handler:

        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Sub

    Public Sub DeleteEmailAccount(strLetter As String)

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        '   Delete this EmailAccount object from the collection of EmailAccount objects:
        MyBase.Remove(strLetter)

        ' Raised after removal, so handlers get only the letter and can no longer look the account
        ' up here.
        RaiseEvent EmailAccountDeleted(strLetter)

        '   Mark the EmailAccount collection object as being dirty:
        mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then
            mobjPublish.RequiresPublishing = True
        End If

Exit_Function:
        On Error Resume Next
        Exit Sub

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        ' After an error, jump to the exit so the event and the dirty marking are skipped.
        GoTo Exit_Function
    End Sub

    ''' <summary>
    ''' Destroy all the existing EmailAccount objects that are currently inside this collection.
    ''' </summary>
    Public Sub DeleteAllEmailAccounts(blnRaiseEvents As Boolean)

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        '   Clear any existing EmailAccount objects from this collection:
        '   We don't need to save all these objects to the DB since they are about to be destroyed anyway.
        If blnRaiseEvents = True Then
            ' Events are raised before the clear so handlers can still look up each account. Each
            ' account gives one event, and none are raised when blnRaiseEvents is False.
            For Each objEmailAccount As CEmailAccount In Me
                RaiseEvent EmailAccountDeleted(objEmailAccount.Letter)
            Next
        End If

        MyBase.Clear()

        '   Mark the EmailAccount collection object as being dirty:
        mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then
            mobjPublish.RequiresPublishing = True
        End If

Exit_Function:
        On Error Resume Next
        Exit Sub

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Sub

    ''' <summary>
    ''' Used in the UI to provide a friendly way to automatically select the
    ''' next available unused letter.
    ''' </summary>
    ''' <param name="strExcludedLetters">A zero-length string will exclude no letters.</param>
    Public Function GetNextAvailableLetter(ByRef strLetter As String, Optional ByRef strExcludedLetters As String = "") As Boolean
        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        Dim blnUnusedLetterFound As Boolean = False

        Dim intAsciiCode As Integer

        On Error GoTo Err_Handler

        GetNextAvailableLetter = False

        '   Letter A=asc 65 through Z=90
        '   Loop through all the letters of the alphabet and find the next unused letter.
        For intAsciiCode = 65 To 90
            '   For each letter, check if it exists in the collection of active letters:
            If LetterIsAvailable(Chr(intAsciiCode)) = True Then
                ' The exclusion test is case-sensitive, so excluded letters must be uppercase; "c"
                ' does not exclude C. Example: with accounts A and B and excluded "C", the result
                ' is D.
                If strExcludedLetters.ToCharArray.Contains(Chr(intAsciiCode)) = False Then
                    '   If it does not exist, but it also does not exist in the string of
                    '   excluded letters, then use it.
                    blnUnusedLetterFound = True
                    ' Exit For keeps intAsciiCode on the found code, which is why it is declared
                    ' outside the loop. A loop that runs to the end leaves it at 91.
                    Exit For
                End If
            End If
        Next

        ' When all 26 letters are used or excluded, strLetter is left as passed in and False is
        ' returned.
        If blnUnusedLetterFound = True Then
            '   Populate the EmailAccount letter assigned with the new unused letter:
            strLetter = Chr(intAsciiCode)
        End If

        Return blnUnusedLetterFound

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Function

    Public Sub HighlightEmailAccount(strEmailGUID As String)

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ' Takes a GUID, not a letter. This only raises the event, and listeners do the
        ' highlighting.
        RaiseEvent HighlightEmailAccountEvent(strEmailGUID)

        On Error Resume Next

        Exit Sub

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Sub

    Public Sub UpdateEmailAccount(strOldLetter As String, strNewLetter As String,
                                  strCredential As String, blnReqAuth As Boolean,
                                  venmPurpose As genmEmailAccountPurpose, strDisplayName As String,
                                  strSMTPServer As String, strSMTPPort As String, blnSMTPSSL As Boolean,
                                  strIMAPServer As String, strIMAPPort As String, blnIMAPSSL As Boolean,
                                  strNote As String, Optional blnUpdateNote As Boolean = True)

        Dim objOldEmailAccount As CEmailAccount = Nothing
        Dim objNewEmailAccount As CEmailAccount = Nothing
        Dim blnPublishingRequired As Boolean = False

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        '   Get a reference to the CEmailAccount being edited:
        objOldEmailAccount = EmailAccount(strOldLetter)

        ' An unknown old letter ends the edit here: nothing is replaced, no event is raised and
        ' the dirty flag is untouched.
        If objOldEmailAccount Is Nothing Then GoTo Exit_Function
        ' So does a new letter that another account holds: removing this account and adding it
        ' under a taken letter would lose it.
        If EmailAccount(strNewLetter) IsNot Nothing AndAlso EmailAccount(strNewLetter) IsNot objOldEmailAccount Then GoTo Exit_Function

        '   Create a copy of the existing CEmailAccount object for editing purposes
        '   and to be used as a reference for determining what, if anything, has changed in
        '   comparison to the new values being passed into this routine.
        objNewEmailAccount = New CEmailAccount
        ' Work on a copy so the stored account stays untouched until the swap, and so the old
        ' values remain available for the comparisons below.
        Call objNewEmailAccount.CopyFromEmailAccountObject(objOldEmailAccount, True)

        With objNewEmailAccount
            '   Check whether any changes were actually made.
            '   If so, update this EmailAccount to use an existing EmailAccount object of the same type:
            If (.Letter = strNewLetter) AndAlso (.Credential = strCredential) AndAlso (.RequireAuth = blnReqAuth) _
                AndAlso (.Purpose = venmPurpose) AndAlso (.DisplayName = strDisplayName) _
                AndAlso (.SMTPServer = strSMTPServer) AndAlso (.SMTPPort = strSMTPPort) AndAlso (.SMTPSSL = blnSMTPSSL) _
                AndAlso (.IMAPServer = strIMAPServer) AndAlso (.IMAPPort = strIMAPPort) AndAlso (.IMAPSSL = blnIMAPSSL) _
                AndAlso ((blnUpdateNote = False) OrElse (.Note = strNote)) Then

                ' All values equal: nothing is replaced, no event is raised and the dirty flag is
                ' untouched.
                GoTo Exit_Function
            End If

        End With

        '   Have any of the core settings been changed (Credential, etc.)?
        '   (Applies only to the Edit mode)
        With objNewEmailAccount
            '   Check any settings that makes this EmailAccount different from the old EmailAccount:
            '   Does this EmailAccount object contain certain critical settings that have
            '   changed and would require the uploading of the configuration file to the
            '   web server?
            If (.Letter <> strNewLetter) OrElse (.Credential <> strCredential) OrElse (.RequireAuth <> blnReqAuth) _
                OrElse (.Purpose <> venmPurpose) OrElse (.DisplayName <> strDisplayName) _
                OrElse (.SMTPServer <> strSMTPServer) OrElse (.SMTPPort <> strSMTPPort) OrElse (.SMTPSSL <> blnSMTPSSL) _
                OrElse (.IMAPServer <> strIMAPServer) OrElse (.IMAPPort <> strIMAPPort) OrElse (.IMAPSSL <> blnIMAPSSL) Then

                ' Note is left out of this test, so a change to the note alone never requires
                ' publishing.
                blnPublishingRequired = True

            End If

        End With

        '   Populate the CEmailAccount object being edited with the new values:
        With objNewEmailAccount
            ' Only the copy gets the new letter. The stored account is then removed under its old
            ' letter and the copy added under the new one, since the collection is keyed by
            ' Letter. Removing first also frees the key when the letter is unchanged.
            .Letter = strNewLetter
            .Credential = strCredential
            .RequireAuth = blnReqAuth
            .Purpose = venmPurpose
            .DisplayName = strDisplayName
            .SMTPServer = strSMTPServer
            .SMTPPort = strSMTPPort
            .SMTPSSL = blnSMTPSSL
            .IMAPServer = strIMAPServer
            .IMAPPort = strIMAPPort
            .IMAPSSL = blnIMAPSSL

            If blnUpdateNote = True Then
                .Note = strNote
            End If

        End With

        '   Prevent the publishing flag from changing to true if no critical
        '   changes were made to this account:
        If blnPublishingRequired = False Then
            ' Lock before the remove-and-re-add below, because AddEmailAccountByObject always sets
            ' RequiresPublishing to True. With the lock on, an edit with no critical change is
            ' meant to leave the publishing flag unchanged while still marking the settings dirty.
            mobjPublish.LockRequiresPublishingFlag = True
        Else
            mobjPublish.LockRequiresPublishingFlag = False
        End If

        '   Clean out the old CEmailAccount object from the collection of objects.
        Remove(strOldLetter)

        '   Add the edited EmailAccount object to the collection.
        Call AddEmailAccountByObject(objEmailAccount:=objNewEmailAccount, blnIgnoreFolders:=False, blnPromptForFolders:=False)

        '   Begin normal processing of this class:
        If mobjPublish.LockRequiresPublishingFlag = True Then
            ' Release the lock right after the re-add so it only covers this edit.
            mobjPublish.LockRequiresPublishingFlag = False
        End If

        objNewEmailAccount.GetCommonFolders(False, "", Nothing)

        ' The old letter is passed so listeners can find the entry under its previous key when the
        ' letter was changed.
        RaiseEvent EmailAccountChanged(objNewEmailAccount, strOldLetter)

        ' Set on every real edit, whether or not publishing was required.
        mobjDirty.Dirty = True

Exit_Function:

        On Error Resume Next

        objOldEmailAccount = Nothing
        objNewEmailAccount = Nothing

Exit Sub

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Sub

    ''' <summary>
    ''' Does an EmailAccount object with the same letter exist?
    ''' </summary>
    Public Overloads Overrides Function ItemExists(strEmailLetter As String) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ItemExists = MyBase.ItemExists(strEmailLetter)

Exit_Function:

        On Error Resume Next

    Exit Function

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    ''' <summary>
    ''' Does an EmailAccount object with the same key exist?
    ''' </summary>
    Public Function ItemExistsByKey(strKey As String) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ItemExistsByKey = MyBase.ItemExists(strKey)

Exit_Function:

        On Error Resume Next

Exit Function

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    ''' <summary>
    ''' Does an EmailAccount object with the same position in the collection already exist?
    ''' </summary>
    Public Overloads Function ItemExistsByPosIndex(intPositionIndex As Integer) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ItemExistsByPosIndex = MyBase.ItemExists(intPositionIndex)

Exit_Function:

        On Error Resume Next

Exit Function

Err_Handler:

        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Function

    ''' <summary>
    ''' Check to see if the specified letter is not yet used by any EmailAccount object.
    ''' </summary>
    Public Function LetterIsAvailable(strLetter As String) As Boolean

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        LetterIsAvailable = False

        ' strLetter is ByVal, so the caller's string is unchanged. " b " is tested as "B".
        strLetter = UCase(Trim(strLetter))

        ' An empty or blank letter is never available.
        If strLetter = "" Then GoTo Exit_Function

        '   Check the internal collection of EmailAccount objects to see if the
        '   specified letter is used:
        For Each objEmailAccount As CEmailAccount In Me
            '   Check to see if the specified letter matches this object's letter:
            If objEmailAccount.Letter = strLetter Then
                ' Stored letters are compared exactly as stored, so only an uppercase stored
                ' letter can match the uppercased input.
                GoTo Exit_Function
            End If
        Next

        '   At this point, the strLetter value is not currently assigned to
        '   any EmailAccount object.
        LetterIsAvailable = True

Exit_Function:

        On Error Resume Next

Exit Function

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr, 0, genmTraceLineColor.Error, -1)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    ''' <summary>
    ''' Copy all values from this collection into a new list of items and return the list object.
    ''' </summary>
    Public Shadows Function ToList() As List(Of CEmailAccount)

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ' A new list is built on each call. Adding to or removing from it does not change this
        ' collection.
        ToList = DirectCast(MyBase.BaseGetAllValues(GetType(CEmailAccount)), CEmailAccount()).ToList

Exit_Function:

        On Error Resume Next

    Exit Function

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next
    End Function

    ''' <summary>
    ''' This method is meant to call the associated event so that external
    ''' classes that need to know when this collection has been loaded from
    ''' disk/internet have been informed.
    ''' </summary>
    Public Sub TriggerLoadComplete()

        Dim lngErr As Integer = 0
        Dim strErr As String = vbNullString

        On Error GoTo Err_Handler

        ' Raised only when this is called. Callers invoke it once loading has finished.
        RaiseEvent EmailAccountsFinishedLoading()

Exit_Function:

Exit Sub

Err_Handler:
        lngErr = Err.Number
        strErr = Err.Description

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)

        Resume Next

    End Sub

End Class
