Imports FOXCore
Imports FOXEnum
Imports MailKit.Net.Imap
Imports MailKit.Search

''' <summary>
''' Needs the local mail servers that .ci/run starts on 127.0.0.1: SMTP (exim4, 25) and IMAP
''' (dovecot, 143) for the system user foxmail, address foxmail@localhost, password FoxMail-Pass1.
''' </summary>
Public Class EmailTests
    <Fact>
    Public Sub TextMessage_GoesThroughTheProjectsEmailAccountToTheCarriersGateway()
        Dim objSession = NewSession()
        ' Each carrier line is a name, a bar and an address format with ~PHONENUMBER~ as its
        ' placeholder. The "local" carrier yields an address on the local server, while "blank"
        ' has an empty format.
        IO.File.WriteAllText(New FOXWin32.CWin32Helper().GetFoxtrotProgramDataFolder() & "PhoneCarriers.txt", "local|~PHONENUMBER~@localhost" & vbLf & "blank|" & vbLf)
        Dim objCredential As CCredential = objSession.Project.Credentials.CreateNewCredentialObject("Mail")
        objCredential.Username = "foxmail@localhost"
        objCredential.SetPassword("FoxMail-Pass1")
        objSession.Project.Credentials.AddCredentialByObject(objCredential)
        ' Account M sends through SMTP on port 25 and reads through IMAP on port 143, both on the
        ' loopback host without TLS, logging in with the credential made above.
        Assert.True(objSession.Project.EmailAccounts.AddEmailAccount("M", objCredential.GUID, True, genmEmailAccountPurpose.SendAndReceive, "Fox Bot", "127.0.0.1", "25", False, "127.0.0.1", "143", False, ""))
        ' A fresh mark goes into the message body through [%Mark], so the search finds only this
        ' run's message.
        Dim strMark As String = Guid.NewGuid.ToString("N")
        AddVariable(objSession, "Mark", strMark)

        Assert.True(objSession.Target.Target_None.Execute_TextMessage(NewAction("EMAIL_LETTER", "M",
            "ACTION_TEXT_PHONEDEFINDEXES", "0", "ACTION_TEXT_PHONENUMBERS", "local", "ACTION_TEXT_PHONEEXTENSIONS", "foxmail",
            "ACTION_TEXT_ENTIREPHONEFORMATS", "", "ACTION_TEXT_TEXTMESSAGE_GENERALESSAGE", "Run [%Mark] done")), objSession.Run.RunSettings.Error_Action.ErrorDesc)

        Using objClient As New ImapClient
            objClient.Connect("127.0.0.1", 143, MailKit.Security.SecureSocketOptions.None)
            objClient.Authenticate("foxmail@localhost", "FoxMail-Pass1")
            objClient.Inbox.Open(MailKit.FolderAccess.ReadOnly)
            Dim intFound As Integer = 0
            ' Delivery is polled up to 50 times, 200 ms apart, which is about 10 seconds in all.
            For intTry As Integer = 1 To 50
                objClient.Inbox.Check()
                intFound = objClient.Inbox.Search(SearchQuery.BodyContains(strMark)).Count
                If intFound > 0 Then Exit For
                Threading.Thread.Sleep(200)
            Next
            ' Exactly one match shows that the action sent one message.
            Assert.Equal(1, intFound)
        End Using

        ' A carrier whose format gives no address fails the action.
        Assert.False(objSession.Target.Target_None.Execute_TextMessage(NewAction("EMAIL_LETTER", "M",
            "ACTION_TEXT_PHONEDEFINDEXES", "0", "ACTION_TEXT_PHONENUMBERS", "blank", "ACTION_TEXT_PHONEEXTENSIONS", "foxmail",
            "ACTION_TEXT_ENTIREPHONEFORMATS", "", "ACTION_TEXT_TEXTMESSAGE_GENERALESSAGE", "Run [%Mark] done")))
        ' The failure is recorded in the run's action error.
        Assert.True(objSession.Run.RunSettings.Error_Action.ErrorOccurred)
    End Sub
End Class
