Imports FOXCore
Imports FOXEnum
Imports GalvaTor
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Search

''' <summary>
''' Needs the local mail servers that .ci/run starts on 127.0.0.1: SMTP (exim4, port 25) and IMAP
''' (dovecot, port 143) for the system user foxmail, address foxmail@localhost, password FoxMail-Pass1.
''' </summary>
Public Class CEmailAccountsTests

    ''' <summary>
    ''' These must match the mailbox account on the local servers, because OpenMailbox logs in with
    ''' them directly and does not go through the account code.
    ''' </summary>
    Private Const mstrADDRESS As String = "foxmail@localhost"
    Private Const mstrPASSWORD As String = "FoxMail-Pass1"

    ''' <summary>
    ''' The same instance goes into RunSettings.Core, and the send test decrypts the stored account
    ''' password with its Encryption, so storing and reading use one object.
    ''' </summary>
    Private ReadOnly mobjCore As New CCore
    Private ReadOnly mobjCredentials As New CCredentials
    ''' <summary>
    ''' WithEvents is needed so the Handles clause below receives PromptForCommonFolders.
    ''' </summary>
    Private WithEvents mobjAccounts As CEmailAccounts
    ''' <summary>
    ''' This stays Nothing until the prompt event fires, so the tests tell "never prompted"
    ''' (Nothing) apart from "prompted with no folders" (an empty list).
    ''' </summary>
    Private mlstPrompted As List(Of String)

    Public Sub New()
        ' xUnit builds a new instance for every test, so each test starts with an empty account
        ' collection and fresh credentials.
        mobjAccounts = New CEmailAccounts With {.Dirty = New CDirty, .Publish = New CPublish, .RunSettings = New CRunSettings With {.Core = mobjCore}, .Credentials = mobjCredentials}
    End Sub

    Private Sub mobjAccounts_PromptForCommonFolders(ByRef objEmailAccount As CEmailAccount, lstFolderNames As List(Of String)) Handles mobjAccounts.PromptForCommonFolders
        ' The list is copied so that later changes the raiser makes to it cannot alter what the
        ' tests assert.
        mlstPrompted = New List(Of String)(lstFolderNames)
    End Sub

    Private Function AddAccount(ByVal strPassword As String) As CEmailAccount
        ' Putting the password in the credential name gives each call a different name.
        Dim objCredential As CCredential = mobjCredentials.CreateNewCredentialObject("Mail " & strPassword)
        objCredential.Username = mstrADDRESS
        objCredential.SetPassword(strPassword)
        mobjCredentials.AddCredentialByObject(objCredential)
        ' SMTP is pointed at port 25 and IMAP at port 143 on the loopback address, both without
        ' SSL, matching the local servers; the account letter is always "M".
        Assert.True(mobjAccounts.AddEmailAccount("M", objCredential.GUID, True, genmEmailAccountPurpose.SendAndReceive, "Fox Mail",
                                                 "127.0.0.1", "25", False, "127.0.0.1", "143", False, ""))
        Return mobjAccounts("M")
    End Function

    Private Shared Function OpenMailbox() As ImapClient
        Dim objClient As New ImapClient
        objClient.Connect("127.0.0.1", 143, MailKit.Security.SecureSocketOptions.None)
        objClient.Authenticate(mstrADDRESS, mstrPASSWORD)
        Return objClient
    End Function

    <Fact>
    Public Sub MailSentWithTheAccountArrivesAndItsFoldersAreReadByImap()
        Using objClient As ImapClient = OpenMailbox()
            Dim objRoot As IMailFolder = objClient.GetFolder(objClient.PersonalNamespaces(0))
            For Each strFolder As String In {"Sent", "Drafts", "Trash"}
                ' Missing Sent, Drafts and Trash folders are created before the account is added,
                ' because the test then expects AddEmailAccount to raise no folder prompt.
                If Not objClient.GetFolders(objClient.PersonalNamespaces(0)).Any(Function(f) f.Name = strFolder) Then objRoot.Create(strFolder, True)
            Next
        End Using

        Dim objAccount As CEmailAccount = AddAccount(mstrPASSWORD)
        ' Nothing here means PromptForCommonFolders was never raised while the account was added.
        Assert.Null(mlstPrompted)

        ' Sent as the hub's account test sends: the account's server, port, SSL, address and password.
        Dim strSubject As String = "Test " & Guid.NewGuid().ToString("N")
        Dim strErr As String = ""
        Dim objMessage As New CEmailMessage
        ' The account stores its password encrypted, so it is decrypted before it is passed to the
        ' SMTP send; strErr becomes the failure message if the call fails.
        Assert.True(objMessage.InitializeEmail(objAccount.SMTPServer, objAccount.Email, mobjCore.Encryption.Decrypt(objAccount.Password), CInt(objAccount.SMTPPort),
                                               objAccount.SMTPSSL, objAccount.Email, objAccount.DisplayName, objAccount.Email, objAccount.Email, "", "",
                                               genmEmailActionPriority.Normal, strSubject, "Sent using the account", genmEmailActionFormat.PlainText, strErr), strErr)
        Assert.True(objMessage.SendEmail(strErr), strErr)

        ' Starting from "x" proves that GetCommonFolders really wrote the empty base it is
        ' expected to return.
        Dim strBase As String = "x"
        Dim lstFolders As New List(Of String)
        Assert.True(objAccount.GetCommonFolders(True, strBase, lstFolders))
        Assert.Equal("", strBase)
        Assert.Contains("INBOX", lstFolders)
        Assert.Contains("Trash", lstFolders)

        Using objClient As ImapClient = OpenMailbox()
            objClient.Inbox.Open(FolderAccess.ReadOnly)
            Dim intFound As Integer = 0
            ' Delivery is asynchronous, so the inbox is checked again up to 20 times at 500 ms
            ' intervals, about ten seconds in all, before the count is judged.
            For intTry As Integer = 1 To 20
                objClient.Inbox.Check()
                intFound = objClient.Inbox.Search(SearchQuery.SubjectContains(strSubject)).Count
                If intFound > 0 Then Exit For
                Threading.Thread.Sleep(500)
            Next
            ' Exactly one match is expected, so a message delivered twice also fails.
            Assert.Equal(1, intFound)
        End Using
    End Sub

    <Fact>
    Public Sub AddEmailAccount_PromptsForFoldersWhenTheImapLogInFails()
        ' The wrong password makes the IMAP log-in fail.
        AddAccount("wrong-password")

        ' The prompt must still be raised, with an empty folder list, and the account must be kept
        ' rather than dropped.
        Assert.NotNull(mlstPrompted)
        Assert.Empty(mlstPrompted)
        Assert.True(mobjAccounts.ItemExists("M"))
    End Sub

End Class
