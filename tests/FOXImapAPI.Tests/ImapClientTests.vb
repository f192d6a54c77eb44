Imports FOXImapAPI

' Against the local IMAP server (.ci/run starts dovecot with the user foxmail).
Public Class ImapClientTests

    <Fact>
    Public Sub AWrongPasswordIsRefused()
        Assert.ThrowsAny(Of Exception)(Function() New ImapClient("127.0.0.1", 143, "foxmail", "wrong", AuthMethod.Login, False, Nothing))
    End Sub

End Class
