Imports FOXCore
Imports FOXEnum
Imports GalvaTor
Imports MailKit.Net.Imap

''' <summary>
''' Needs the local mail servers that .ci/run starts: IMAP on 127.0.0.1:143 (dovecot) for the
''' system user foxmail, password FoxMail-Pass1.
''' </summary>
Public Class CEmailAccountsTests

    Private Const mstrUSER As String = "foxmail"
    Private Const mstrPASSWORD As String = "FoxMail-Pass1"

    Private mobjCredentials As New CCredentials
    Private WithEvents mobjAccounts As CEmailAccounts
    Private mlstPrompted As List(Of String)

    Public Sub New()
        mobjAccounts = New CEmailAccounts With {.Dirty = New CDirty, .Publish = New CPublish, .RunSettings = New CRunSettings With {.Core = New CCore}, .Credentials = mobjCredentials}
    End Sub

    Private Sub mobjAccounts_PromptForCommonFolders(ByRef objEmailAccount As CEmailAccount, lstFolderNames As List(Of String)) Handles mobjAccounts.PromptForCommonFolders
        mlstPrompted = New List(Of String)(lstFolderNames)
    End Sub

    Private Function AddAccount(ByVal strPassword As String) As CEmailAccount
        Dim objCredential As CCredential = mobjCredentials.CreateNewCredentialObject("Mail " & strPassword)
        objCredential.Username = mstrUSER
        objCredential.SetPassword(strPassword)
        mobjCredentials.AddCredentialByObject(objCredential)
        Assert.True(mobjAccounts.AddEmailAccount("M", objCredential.GUID, True, genmEmailAccountPurpose.SendAndReceive, "Fox Mail",
                                                 "127.0.0.1", "25", False, "127.0.0.1", "143", False, ""))
        Return mobjAccounts("M")
    End Function

    <Fact>
    Public Sub AddEmailAccount_FindsTheCommonFoldersByImap()
        Using objClient As New ImapClient
            objClient.Connect("127.0.0.1", 143, MailKit.Security.SecureSocketOptions.None)
            objClient.Authenticate(mstrUSER, mstrPASSWORD)
            Dim objRoot As MailKit.IMailFolder = objClient.GetFolder(objClient.PersonalNamespaces(0))
            For Each strFolder As String In {"Sent", "Drafts", "Trash"}
                If Not objClient.GetFolders(objClient.PersonalNamespaces(0)).Any(Function(f) f.Name = strFolder) Then objRoot.Create(strFolder, True)
            Next
            objClient.Disconnect(True)
        End Using

        Dim objAccount As CEmailAccount = AddAccount(mstrPASSWORD)

        Assert.Null(mlstPrompted)
        Assert.Equal(mstrUSER, objAccount.Email)
        Dim strBase As String = "x"
        Dim lstFolders As New List(Of String)
        Assert.True(objAccount.GetCommonFolders(True, strBase, lstFolders))
        Assert.Equal("", strBase)
        Assert.Contains("INBOX", lstFolders)
        Assert.Contains("Trash", lstFolders)
    End Sub

    <Fact>
    Public Sub AddEmailAccount_PromptsForFoldersWhenTheImapLogInFails()
        AddAccount("wrong-password")

        Assert.NotNull(mlstPrompted)
        Assert.Empty(mlstPrompted)
        Assert.True(mobjAccounts.ItemExists("M"))
    End Sub

End Class
