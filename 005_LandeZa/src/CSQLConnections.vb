Imports FOXCore
Imports FOXEnum
Imports FOXDiag
Imports FOXCollection

''' <summary>
''' The project's SQL connections, keyed by their letter (A to Z). Diag, Credentials, DLLChecker
''' and RunSettings set here are handed to every connection in the collection and to each one added.
''' </summary>
Public Class CSQLConnections
    Inherits CGeneric_Collection

    Private mobjDiag As CDiag
    Private mobjDirty As CDirty
    Private mobjPublish As CPublish
    Private mobjCredentials As CCredentials
    Private mobjDLLChecker As CDLLChecker
    Private mobjRunSettings As CRunSettings

    Public Event SQLConnectionAdded(ByVal objSQLConnection As CSQLConnection)
    Public Event UpdateSQLConnectionLetterInAllActionsEvent(ByVal strOldLetter As String, ByVal strNewLetter As String)

#Region " Properties "

    Public Property Credentials As CCredentials
        Get
            Return mobjCredentials
        End Get
        Set(value As CCredentials)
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

    Public Property Dirty As CDirty
        Get
            Return mobjDirty
        End Get
        Set(value As CDirty)
            mobjDirty = value
        End Set
    End Property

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
        Try
            If Not LetterIsAvailable(objSQLConnection.Letter) Then Return False
            With objSQLConnection
                .Diag = mobjDiag
                .Credentials = mobjCredentials
                .DLLChecker = mobjDLLChecker
                .RunSettings = mobjRunSettings
            End With
            MyBase.Add(objSQLConnection, objSQLConnection.Letter)
            RaiseEvent SQLConnectionAdded(objSQLConnection)
            SetChanged()
            Return True
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
            Return False
        End Try
    End Function

    Public Sub DeleteSQLConnection(ByVal strLetter As String)
        Try
            If Not MyBase.ItemExists(strLetter) Then Exit Sub
            MyBase.Remove(strLetter)
            SetChanged()
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Gives the first free letter from A to Z that is not in strExcludedLetters; False when none is free.
    ''' </summary>
    Public Function GetNextAvailableLetter(ByRef strLetter As String, Optional ByVal strExcludedLetters As String = "") As Boolean
        For intChar As Integer = Asc("A") To Asc("Z")
            If LetterIsAvailable(Chr(intChar)) AndAlso InStr(strExcludedLetters.ToUpper, Chr(intChar)) = 0 Then
                strLetter = Chr(intChar)
                Return True
            End If
        Next
        Return False
    End Function

    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        If strLetter Is Nothing Then Return False
        strLetter = strLetter.Trim.ToUpper
        If strLetter.Length <> 1 OrElse strLetter < "A" OrElse strLetter > "Z" Then Return False
        Return Not MyBase.ItemExists(strLetter)
    End Function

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
            Dim objSQLConnection As CSQLConnection = SQLConnection(strOrigLetter)
            If objSQLConnection Is Nothing Then Exit Sub
            strNewLetter = strNewLetter.Trim.ToUpper
            Dim blnNewLetter As Boolean = Not String.Equals(objSQLConnection.Letter, strNewLetter, StringComparison.OrdinalIgnoreCase)
            If blnNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then Exit Sub
            With objSQLConnection
                .Server = strServer
                .ServerType = venmServerType
                .Port = strPort
                .AuthType = venmAuthType
                .CredentialGUID = strCredentialGUID
                .Database = strDatabase
                .Timeout = strTimeout
                If blnUpdateNote Then .Note = strNote
            End With
            If blnNewLetter Then
                MyBase.Remove(strOrigLetter)
                objSQLConnection.Letter = strNewLetter
                MyBase.Add(objSQLConnection, strNewLetter)
                RaiseEvent UpdateSQLConnectionLetterInAllActionsEvent(strOrigLetter, strNewLetter)
            End If
            SetChanged()
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, ex.Message)
        End Try
    End Sub

    Private Sub SetChanged()
        If mobjDirty IsNot Nothing Then mobjDirty.Dirty = True
        If mobjPublish IsNot Nothing Then mobjPublish.RequiresPublishing = True
    End Sub

#End Region

End Class
