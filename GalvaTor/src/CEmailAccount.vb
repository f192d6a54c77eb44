Option Strict On
Option Explicit On

Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Security

''' <summary>
''' One email account of a project, under a letter (A-Z): the SMTP settings that sending uses and
''' the IMAP settings that reading uses. The address and password come from the credential named
''' by Credential when the Credentials hold it, else from Email and Password as set; the password
''' is kept encrypted. Server, port and address may hold tokens, translated through RunSettings.Core.
''' </summary>
Public Class CEmailAccount

    Private Const mintIMAP_TIMEOUT_MS As Integer = 15000

    Private mstrEmail As String = String.Empty
    Private mstrPassword As String = String.Empty

    ' What GetCommonFolders last found, and for which server, port, SSL and address.
    Private mstrFoldersFoundFor As String = Nothing
    Private mblnCommonFoldersFound As Boolean
    Private mstrFolderBaseName As String = String.Empty
    Private mlstFolderNames As New List(Of String)

    Public Property Diag As CDiag
    Public Property Credentials As CCredentials
    Public Property RunSettings As CRunSettings

    Public Property Letter As String = String.Empty
    ''' <summary>
    ''' The GUID of the credential holding the address (user name) and the encrypted password.
    ''' </summary>
    Public Property Credential As String = String.Empty
    ''' <summary>
    ''' Whether the SMTP server wants a log-in before it sends.
    ''' </summary>
    Public Property RequireAuth As Boolean
    Public Property Purpose As genmEmailAccountPurpose
    Public Property DisplayName As String = String.Empty
    Public Property SMTPServer As String = String.Empty
    Public Property SMTPPort As String = String.Empty
    Public Property SMTPSSL As Boolean
    Public Property IMAPServer As String = String.Empty
    Public Property IMAPPort As String = String.Empty
    Public Property IMAPSSL As Boolean
    Public Property Note As String = String.Empty
    ''' <summary>
    ''' Set on the account that the project's properties name for text messages.
    ''' </summary>
    Public Property FromProjectProperties As Boolean
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    Public Property Email As String
        Get
            If Credentials IsNot Nothing AndAlso Credentials.Exists(Credential) Then Return Credentials.Credential(Credential).Username
            Return mstrEmail
        End Get
        Set(ByVal value As String)
            mstrEmail = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The encrypted password.
    ''' </summary>
    Public Property Password As String
        Get
            If Credentials IsNot Nothing AndAlso Credentials.Exists(Credential) Then Return Credentials.Credential(Credential).Password
            Return mstrPassword
        End Get
        Set(ByVal value As String)
            mstrPassword = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Copies the settings of objSource. blnCopyReferences also copies its Diag, Credentials,
    ''' RunSettings and the folders its GetCommonFolders found.
    ''' </summary>
    Public Sub CopyFromEmailAccountObject(ByVal objSource As CEmailAccount, ByVal blnCopyReferences As Boolean)
        If objSource Is Nothing Then Exit Sub
        With objSource
            Letter = .Letter
            Credential = .Credential
            mstrEmail = .mstrEmail
            mstrPassword = .mstrPassword
            RequireAuth = .RequireAuth
            Purpose = .Purpose
            DisplayName = .DisplayName
            SMTPServer = .SMTPServer
            SMTPPort = .SMTPPort
            SMTPSSL = .SMTPSSL
            IMAPServer = .IMAPServer
            IMAPPort = .IMAPPort
            IMAPSSL = .IMAPSSL
            Note = .Note
            FromProjectProperties = .FromProjectProperties
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
            If blnCopyReferences Then
                Diag = .Diag
                Credentials = .Credentials
                RunSettings = .RunSettings
                mstrFoldersFoundFor = .mstrFoldersFoundFor
                mblnCommonFoldersFound = .mblnCommonFoldersFound
                mstrFolderBaseName = .mstrFolderBaseName
                mlstFolderNames = New List(Of String)(.mlstFolderNames)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Logs in to the IMAP server and looks for the common folders (Sent, Drafts and Trash, by
    ''' their special-use flags or usual names). True when all three are there, or when the account
    ''' does not receive mail. strFolderBaseName gets the path the Sent folder lies under ("" at
    ''' the top, "INBOX." and the like otherwise); lstFolderNames, when given, every folder on the
    ''' server. Unless blnForceRefresh, the answer found for the same server and address is reused.
    ''' </summary>
    Public Function GetCommonFolders(ByVal blnForceRefresh As Boolean, ByRef strFolderBaseName As String, ByVal lstFolderNames As List(Of String)) As Boolean
        If Purpose = genmEmailAccountPurpose.SendOnly Then Return True

        Dim strServer As String = Translate(IMAPServer)
        Dim strPort As String = Translate(IMAPPort)
        Dim strEmail As String = Translate(Email)
        Dim strKey As String = String.Join(vbTab, strServer, strPort, IMAPSSL.ToString, strEmail)

        If blnForceRefresh OrElse strKey <> mstrFoldersFoundFor Then
            mstrFoldersFoundFor = Nothing
            mblnCommonFoldersFound = False
            mstrFolderBaseName = String.Empty
            mlstFolderNames.Clear()
            Dim intPort As Integer
            If strServer.Trim = "" OrElse Not Integer.TryParse(strPort, intPort) Then
                TraceError("IMAP server or port missing (server='" & strServer & "', port='" & strPort & "')")
                Return False
            End If
            If Not FindCommonFolders(strServer, intPort, strEmail) Then Return False
            mstrFoldersFoundFor = strKey
        End If

        strFolderBaseName = mstrFolderBaseName
        If lstFolderNames IsNot Nothing Then
            lstFolderNames.Clear()
            lstFolderNames.AddRange(mlstFolderNames)
        End If
        Return mblnCommonFoldersFound
    End Function

    Private Function FindCommonFolders(ByVal strServer As String, ByVal intPort As Integer, ByVal strEmail As String) As Boolean
        Dim objSent As IMailFolder = Nothing, objDrafts As IMailFolder = Nothing, objTrash As IMailFolder = Nothing
        Try
            Using objClient As New ImapClient
                objClient.Timeout = mintIMAP_TIMEOUT_MS
                objClient.Connect(strServer, intPort, If(IMAPSSL, SecureSocketOptions.Auto, SecureSocketOptions.None))
                objClient.Authenticate(strEmail, DecryptPassword())

                For Each objFolder As IMailFolder In objClient.GetFolders(objClient.PersonalNamespaces(0))
                    mlstFolderNames.Add(objFolder.FullName)
                    If IsFolder(objFolder, FolderAttributes.Sent, {"Sent", "Sent Items", "Sent Messages", "Sent Mail"}) AndAlso objSent Is Nothing Then objSent = objFolder
                    If IsFolder(objFolder, FolderAttributes.Drafts, {"Drafts", "Draft"}) AndAlso objDrafts Is Nothing Then objDrafts = objFolder
                    If IsFolder(objFolder, FolderAttributes.Trash, {"Trash", "Deleted Items", "Deleted Messages", "Bin"}) AndAlso objTrash Is Nothing Then objTrash = objFolder
                Next

                mblnCommonFoldersFound = objSent IsNot Nothing AndAlso objDrafts IsNot Nothing AndAlso objTrash IsNot Nothing
                If objSent IsNot Nothing AndAlso objSent.ParentFolder IsNot Nothing AndAlso objSent.ParentFolder.FullName <> "" Then
                    mstrFolderBaseName = objSent.ParentFolder.FullName & objSent.DirectorySeparator
                End If
                objClient.Disconnect(True)
            End Using
            Return True
        Catch ex As Exception
            TraceError("IMAP " & strServer & ":" & intPort & " -> " & ex.Message)
            Return False
        End Try
    End Function

    Private Shared Function IsFolder(ByVal objFolder As IMailFolder, ByVal venmSpecialUse As FolderAttributes, ByVal aryNames As String()) As Boolean
        Return (objFolder.Attributes And venmSpecialUse) <> 0 OrElse
               aryNames.Any(Function(s) String.Equals(s, objFolder.Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function Translate(ByVal strValue As String) As String
        If RunSettings IsNot Nothing AndAlso RunSettings.Core IsNot Nothing Then strValue = RunSettings.Core.TranslateEntireString(strValue)
        Return If(strValue, String.Empty).Trim
    End Function

    Private Function DecryptPassword() As String
        If RunSettings IsNot Nothing AndAlso RunSettings.Core IsNot Nothing Then Return RunSettings.Core.Encryption.Decrypt(Password)
        Using objEncryption As New FOXEncryption.CAESEncryption
            Return objEncryption.Decrypt(Password)
        End Using
    End Function

    Private Sub TraceError(ByVal strMessage As String)
        If Diag IsNot Nothing AndAlso Diag.IsTraceOn Then Diag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), strMessage, 0, 0, True, genmTraceLineColor.Error)
        MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), strMessage)
    End Sub

End Class
