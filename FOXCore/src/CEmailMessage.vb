Imports System.Net.Mail
Imports FOXEnum

''' <summary>
''' One mail sent through an account's SMTP server: InitializeEmail builds it, SendEmail sends it.
''' The message is sent from strFromAddress, or from the account's user name when that is blank.
''' </summary>
Public Class CEmailMessage
    Private mobjDiag As FOXDiag.CDiag
    ''' <summary>
    ''' Both objects are set only by InitializeEmail. SendEmail called before a successful
    ''' InitializeEmail ends in its Catch and returns False with the exception's message.
    ''' </summary>
    Private mobjMessage As MailMessage
    Private mobjClient As SmtpClient

    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public ReadOnly Property RealEmailMessage As MailMessage
        Get
            Return mobjMessage
        End Get
    End Property

    Public ReadOnly Property AttachmentCount As Integer
        Get
            ' Before InitializeEmail there is no message, so the count is 0.
            If mobjMessage Is Nothing Then Return 0
            Return mobjMessage.Attachments.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds the message; strTo, strCC and strBCC may list several addresses separated by ";" or
    ''' ",". False with strErrMsg when an address or the server is not usable.
    ''' </summary>
    Public Function InitializeEmail(ByVal strSMTPServer As String, ByVal strUsername As String, ByVal strPassword As String, ByVal intPort As Integer,
                                    ByVal blnSSL As Boolean, ByVal strAccountLetter As String, ByVal strDisplayName As String, ByVal strFromAddress As String,
                                    ByVal strTo As String, ByVal strCC As String, ByVal strBCC As String, ByVal venmPriority As genmEmailActionPriority,
                                    ByVal strSubject As String, ByVal strBody As String, ByVal venmFormat As genmEmailActionFormat,
                                    ByRef strErrMsg As String) As Boolean
        Try
            ' A malformed sender address throws here and the function returns False. The old
            ' message has already been discarded by then. Priority maps HighImportance to High and
            ' LowImportance to Low, and every other value to Normal. Only the HTML format sets
            ' IsBodyHtml.
            mobjMessage = New MailMessage With {
                .From = New MailAddress(If(strFromAddress <> "", strFromAddress, strUsername), strDisplayName),
                .Subject = strSubject,
                .Body = strBody,
                .IsBodyHtml = (venmFormat = genmEmailActionFormat.HTML),
                .Priority = If(venmPriority = genmEmailActionPriority.HighImportance, MailPriority.High,
                               If(venmPriority = genmEmailActionPriority.LowImportance, MailPriority.Low, MailPriority.Normal))}
            AddAddresses(mobjMessage.To, strTo)
            AddAddresses(mobjMessage.CC, strCC)
            AddAddresses(mobjMessage.Bcc, strBCC)
            mobjClient = New SmtpClient(strSMTPServer, intPort) With {.EnableSsl = blnSSL}
            ' With a blank user name no credentials are set, so the client connects without
            ' logging in.
            If strUsername <> "" Then mobjClient.Credentials = New System.Net.NetworkCredential(strUsername, strPassword)
            Return True
        Catch ex As Exception
            strErrMsg = ex.Message
            Return False
        End Try
    End Function

    Public Function SendEmail(ByRef strErrMsg As String) As Boolean
        Try
            mobjClient.Send(mobjMessage)
            Return True
        Catch ex As Exception
            strErrMsg = ex.Message
            ' Only send failures are printed through diagnostics. Failures in InitializeEmail come
            ' back only through strErrMsg.
            FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    Private Shared Sub AddAddresses(ByVal colAddresses As MailAddressCollection, ByVal strAddresses As String)
        ' Example: "a; ,b" splits into "a", " " and "b". The empty-entry option does not drop " ",
        ' but the Trim test skips it, so "a" and "b" are added. Parsing happens in the
        ' collection's Add, and an invalid address throws there, which makes InitializeEmail
        ' return False.
        For Each strAddress As String In If(strAddresses, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            If strAddress.Trim <> "" Then colAddresses.Add(strAddress.Trim)
        Next
    End Sub
End Class
