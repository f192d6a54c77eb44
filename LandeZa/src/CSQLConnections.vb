Imports FOXCore
Imports FOXEnum
Imports FOXDiag
Imports FOXCollection

''' <summary>
''' The project's SQL connections, keyed by their letter (A to Z). Diag, Credentials, DLLChecker
''' and RunSettings set here are handed to every connection in the collection and to each one added.
''' </summary>
Public Class CSQLConnections
    Inherits CLetterConnections(Of CSQLConnection)

    ''' <summary>
    ''' Backing values that AddSQLConnectionByObject copies into each connection as it is added, so
    ''' a connection added after a setter runs still gets the current Diag, Credentials, DLLChecker
    ''' and RunSettings.
    ''' </summary>
    Private mobjDiag As CDiag
    Private mobjCredentials As CCredentials
    Private mobjDLLChecker As CDLLChecker
    Private mobjRunSettings As CRunSettings

    ''' <summary>
    ''' Raised by AddSQLConnectionByObject only after AddConnection accepts the connection; a
    ''' refused or failed add raises nothing.
    ''' </summary>
    Public Event SQLConnectionAdded(ByVal objSQLConnection As CSQLConnection)
    ''' <summary>
    ''' Raised by UpdateSQLConnection with the old letter as passed in and the new letter trimmed
    ''' and upper-cased.
    ''' </summary>
    Public Event UpdateSQLConnectionLetterInAllActionsEvent(ByVal strOldLetter As String, ByVal strNewLetter As String)

    Public Sub New()
        ' Hands the base class a getter and a setter for Letter, the key the collection is built
        ' on.
        MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
    End Sub

#Region " Properties "

    Public Property Credentials As CCredentials
        Get
            Return mobjCredentials
        End Get
        Set(value As CCredentials)
            ' The field is stored before the loop so that connections added later pick up the same
            ' value; the loop then pushes it to those already held.
            mobjCredentials = value
            For Each objSQLConnection As CSQLConnection In Me
                objSQLConnection.Credentials = value
            Next
        End Set
    End Property

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            mobjDiag = value
            For Each objSQLConnection As CSQLConnection In Me
                objSQLConnection.Diag = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Read by SetChanged; while it is Nothing, changes set no dirty flag.
    ''' </summary>
    Public Property Dirty As CDirty

    Public Property DLLChecker As CDLLChecker
        Get
            Return mobjDLLChecker
        End Get
        Set(value As CDLLChecker)
            mobjDLLChecker = value
            For Each objSQLConnection As CSQLConnection In Me
                objSQLConnection.DLLChecker = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Read by SetChanged; while it is Nothing, no publishing requirement is recorded.
    ''' </summary>
    Public Property Publish As CPublish

    Public Property RunSettings As CRunSettings
        Get
            Return mobjRunSettings
        End Get
        Set(value As CRunSettings)
            mobjRunSettings = value
            For Each objSQLConnection As CSQLConnection In Me
                objSQLConnection.RunSettings = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Nothing when no connection has that position (1 to Count) or letter.
    ''' </summary>
    Default Public ReadOnly Property SQLConnection(ByVal intPositionIndex As Integer) As CSQLConnection
        Get
            Return DirectCast(MyBase.ItemByIndex(intPositionIndex), CSQLConnection)
        End Get
    End Property

    Default Public ReadOnly Property SQLConnection(ByVal strLetter As String) As CSQLConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CSQLConnection)
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds a fresh CSQLConnection from the given values, with port and timeout kept as strings,
    ''' and leaves the shared objects, the checks and the event to AddSQLConnectionByObject.
    ''' </summary>
    Public Function AddSQLConnection(ByVal strLetter As String, ByVal strServer As String, ByVal venmServerType As genmSQLServerType,
                                     ByVal strPort As String, ByVal venmAuthType As genmSQLAuthenticationType,
                                     ByVal strCredentialGUID As String, ByVal strDatabase As String, ByVal strNote As String,
                                     ByVal strTimeout As String) As Boolean
        Dim objSQLConnection As New CSQLConnection
        With objSQLConnection
            .Letter = strLetter
            .Server = strServer
            .ServerType = venmServerType
            .Port = strPort
            .AuthType = venmAuthType
            .CredentialGUID = strCredentialGUID
            .Database = strDatabase
            .Note = strNote
            .Timeout = strTimeout
        End With
        Return AddSQLConnectionByObject(objSQLConnection)
    End Function

    ''' <summary>
    ''' False when the letter is blank or already taken.
    ''' </summary>
    Public Function AddSQLConnectionByObject(ByVal objSQLConnection As CSQLConnection) As Boolean
        ' The collection's shared objects are assigned before AddConnection is called, so the
        ' passed object is changed even when the add is then refused.
        Try
            With objSQLConnection
                .Diag = mobjDiag
                .Credentials = mobjCredentials
                .DLLChecker = mobjDLLChecker
                .RunSettings = mobjRunSettings
            End With
            If Not AddConnection(objSQLConnection) Then Return False
            RaiseEvent SQLConnectionAdded(objSQLConnection)
            Return True
        Catch ex As Exception
            ' Any exception is reported and turned into False, so a caller sees the same result as
            ' for a refused letter.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    Public Sub DeleteSQLConnection(ByVal strLetter As String)
        DeleteConnection(strLetter)
    End Sub

    ''' <summary>
    ''' Changes the connection under strOrigLetter and moves it to strNewLetter when that differs
    ''' and is free; the actions that use the old letter are told through
    ''' UpdateSQLConnectionLetterInAllActionsEvent.
    ''' </summary>
    Public Sub UpdateSQLConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strServer As String,
                                   ByVal venmServerType As genmSQLServerType, ByVal strPort As String,
                                   ByVal venmAuthType As genmSQLAuthenticationType, ByVal strCredentialGUID As String,
                                   ByVal strDatabase As String, ByVal strNote As String, ByVal strTimeout As String,
                                   Optional ByVal blnUpdateNote As Boolean = True)
        Try
            ' The lambda is handed to UpdateConnection to apply the new settings; its Boolean
            ' result alone decides whether the letter-change event goes out.
            If UpdateConnection(strOrigLetter, strNewLetter, Sub(o)
                                                                 o.Server = strServer
                                                                 o.ServerType = venmServerType
                                                                 o.Port = strPort
                                                                 o.AuthType = venmAuthType
                                                                 o.CredentialGUID = strCredentialGUID
                                                                 o.Database = strDatabase
                                                                 o.Timeout = strTimeout
                                                                 ' With blnUpdateNote False the connection keeps its
                                                                 ' existing note and strNote is ignored.
                                                                 If blnUpdateNote Then o.Note = strNote
                                                             End Sub) Then
                ' Only the new letter is normalised here: passing " b " as strNewLetter sends "B",
                ' while strOrigLetter goes out exactly as given.
                RaiseEvent UpdateSQLConnectionLetterInAllActionsEvent(strOrigLetter, strNewLetter.Trim.ToUpper)
            End If
        Catch ex As Exception
            ' Errors are reported and swallowed; the caller gets no sign that the update failed.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the project changed, and flags it for publishing only when blnRequiresPublishing is
    ''' True and Publish is set; with Dirty and Publish both Nothing it does nothing.
    ''' </summary>
    Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

#End Region

End Class
