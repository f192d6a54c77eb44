Imports System.Net.Security
Imports MailKit.Security

''' <summary>
''' How ImapClient signs in.
''' </summary>
Public Enum AuthMethod
    ''' <summary>IMAP's LOGIN command.</summary>
    Login
End Enum

''' <summary>
''' An IMAP connection (over MailKit) that connects and signs in when it is made, and raises the
''' server's error when it cannot.
''' </summary>
Public Class ImapClient
    Implements IDisposable

    Private ReadOnly mobjClient As New MailKit.Net.Imap.ImapClient

    Public Sub New(ByVal strHostname As String, ByVal intPort As Integer, ByVal strUsername As String, ByVal strPassword As String,
                   ByVal venmMethod As AuthMethod, ByVal blnSSL As Boolean, ByVal objValidate As RemoteCertificateValidationCallback)
        mobjClient.Timeout = 15000
        If objValidate IsNot Nothing Then mobjClient.ServerCertificateValidationCallback = objValidate
        mobjClient.Connect(strHostname, intPort, If(blnSSL, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
        ' With no SASL mechanism left, MailKit signs in by the LOGIN command.
        If venmMethod = AuthMethod.Login Then mobjClient.AuthenticationMechanisms.Clear()
        mobjClient.Authenticate(strUsername, strPassword)
    End Sub

    Public Sub Logout()
        If mobjClient.IsConnected Then mobjClient.Disconnect(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjClient.Dispose()
    End Sub

End Class
