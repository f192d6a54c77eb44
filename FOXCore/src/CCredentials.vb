Imports FOXEnum

''' <summary>
''' The project's credentials in the order they were added, each found by its GUID or by name
''' (names compare case-blind). Item is 1-based. Changes set the Dirty and Publish flags.
''' </summary>
Public Class CCredentials
    Implements IEnumerable
    Implements IDisposable

    ''' <summary>
    ''' Credentials are kept in the order they were added. Item maps its 1-based index onto this
    ''' 0-based list, and Credential and CredentialByName return the first match they find.
    ''' </summary>
    Private mlstCredentials As New List(Of CCredential)
    ''' <summary>
    ''' A single encryption object is handed to every credential this collection creates, adds or
    ''' puts in place, so all of them share one instance.
    ''' </summary>
    Private mobjEncryption As New FOXEncryption.CAESEncryption
    Private mobjDiag As FOXDiag.CDiag
    ''' <summary>
    ''' Dirty and Publish may be left unset. SetChanged checks each one for Nothing, so changes then
    ''' raise their events but flag nothing.
    ''' </summary>
    Private mobjDirty As CDirty
    Private mobjPublish As CPublish

    Public Event CredentialAdded(ByVal objCredential As CCredential)
    ''' <summary>
    ''' The old name is passed along because the replacing object may carry a different name, and
    ''' handlers can still find the entry under its former name.
    ''' </summary>
    Public Event CredentialChanged(ByVal objCredential As CCredential, ByVal strName As String)
    Public Event CredentialDeleted(ByVal strName As String)

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(ByVal value As CDirty)
            mobjDirty = value
        End Set
    End Property

    Public Property Publish As CPublish
        Get
            Return mobjPublish
        End Get
        Set(ByVal value As CPublish)
            mobjPublish = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstCredentials.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal intIndex As Integer) As CCredential
        Get
            ' Example with three credentials: Item(1) is the first and Item(3) the last. Item(0)
            ' and Item(4) return Nothing instead of throwing.
            If intIndex < 1 OrElse intIndex > mlstCredentials.Count Then Return Nothing
            Return mlstCredentials(intIndex - 1)
        End Get
    End Property

    ''' <summary>
    ''' The credential with that GUID, or Nothing.
    ''' </summary>
    Public Function Credential(ByVal strGUID As String) As CCredential
        Return mlstCredentials.Find(Function(objCred) objCred.GUID = strGUID)
    End Function

    Public Function CredentialByName(ByVal strName As String) As CCredential
        ' When two names differ only in case, the one added first is returned. A Nothing strName
        ' matches a credential whose Name is Nothing.
        Return mlstCredentials.Find(Function(objCred) String.Equals(objCred.Name, strName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function Exists(ByVal strGUID As String) As Boolean
        Return Credential(strGUID) IsNot Nothing
    End Function

    Public Function ExistsByName(ByVal strName As String) As Boolean
        Return CredentialByName(strName) IsNot Nothing
    End Function

    ''' <summary>
    ''' A new credential with a new GUID and no fields, not yet added.
    ''' </summary>
    Public Function CreateNewCredentialObject(ByVal strName As String) As CCredential
        Dim objCredential As New CCredential
        With objCredential
            .Name = strName
            ' The GUID is stored in upper case in the standard hyphenated form.
            .GUID = Guid.NewGuid.ToString.ToUpper
            .Fields = New Dictionary(Of String, CCredential_Field)
            ' Encryption and Diag are set here so the object works before it is added. Adding it
            ' later sets Encryption again but not Diag.
            .Encryption = mobjEncryption
            .Diag = mobjDiag
        End With
        Return objCredential
    End Function

    Public Sub AddCredentialByObject(ByVal objCredential As CCredential)
        ' A Nothing argument is dropped without flags or an event. There is no duplicate check, so
        ' adding the same GUID twice gives two entries and lookups find the first.
        If objCredential Is Nothing Then Exit Sub
        objCredential.Encryption = mobjEncryption
        mlstCredentials.Add(objCredential)
        SetChanged()
        RaiseEvent CredentialAdded(objCredential)
    End Sub

    ''' <summary>
    ''' Puts objCredential in the place of the credential with strGUID.
    ''' </summary>
    Public Sub UpdateCredential(ByVal strGUID As String, ByVal objCredential As CCredential)
        ' The replacement takes the old entry's position, so Item order does not change. A GUID
        ' that is not found, or a Nothing object, changes nothing and raises no event. The new
        ' object's GUID is not compared with strGUID.
        Dim intIndex As Integer = mlstCredentials.FindIndex(Function(objCred) objCred.GUID = strGUID)
        If intIndex < 0 OrElse objCredential Is Nothing Then Exit Sub
        Dim strOldName As String = mlstCredentials(intIndex).Name
        objCredential.Encryption = mobjEncryption
        mlstCredentials(intIndex) = objCredential
        SetChanged()
        RaiseEvent CredentialChanged(objCredential, strOldName)
    End Sub

    Public Sub DeleteCredential(ByVal strGUID As String)
        Dim objCredential As CCredential = Credential(strGUID)
        If objCredential Is Nothing Then Exit Sub
        mlstCredentials.Remove(objCredential)
        SetChanged()
        RaiseEvent CredentialDeleted(objCredential.Name)
    End Sub

    Public Sub DeleteAllCredentials()
        Do While mlstCredentials.Count > 0
            ' Each pass deletes one present entry, working from the end, so CredentialDeleted is
            ' raised once per credential and the loop ends when the list is empty.
            DeleteCredential(mlstCredentials(mlstCredentials.Count - 1).GUID)
        Loop
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' This enumerates the live list, so adding or deleting during a For Each throws
        ' InvalidOperationException.
        Return mlstCredentials.GetEnumerator()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing here raises no CredentialDeleted events and sets no flags, unlike
        ' DeleteAllCredentials.
        mlstCredentials.Clear()
    End Sub

    Private Sub SetChanged()
        If mobjDirty IsNot Nothing Then mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then mobjPublish.RequiresPublishing = True
    End Sub
End Class
