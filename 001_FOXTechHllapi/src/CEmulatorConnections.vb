Option Strict On
Option Explicit On

Imports System.Reflection
Imports FOXCollection
Imports FOXCore
Imports FOXDiag
Imports FOXEnum

''' <summary>
''' The emulator connections of a project, keyed by their letter (A-Z). Adding, changing or
''' deleting one marks the project dirty and in need of publishing.
''' </summary>
Public Class CEmulatorConnections
    Inherits CGeneric_Collection

    Private mobjDiag As CDiag

    Public Property Dirty As CDirty
    Public Property Publish As CPublish
    Public Property EmulatorDefs As CEmulatorDefs

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As CDiag)
            mobjDiag = value
            For Each objConnection As CEmulatorConnection In Me
                objConnection.Diag = value
            Next
        End Set
    End Property

    Default Public ReadOnly Property EmulatorConnection(ByVal intPositionIndex As Integer) As CEmulatorConnection
        Get
            Return CType(MyBase.ItemByIndex(intPositionIndex), CEmulatorConnection)
        End Get
    End Property

    Default Public ReadOnly Property EmulatorConnection(ByVal strLetter As String) As CEmulatorConnection
        Get
            Return CType(MyBase.ItemByKey(strLetter), CEmulatorConnection)
        End Get
    End Property

    Public Function AddEmulatorConnection(ByVal strLetter As String, ByVal venmEmulatorType As genmEmulatorType, ByVal venmHostType As genmHostType,
                                          ByVal strShortName As String, ByVal strNote As String) As Boolean
        Dim objConnection As New CEmulatorConnection
        With objConnection
            .Diag = mobjDiag
            .Letter = strLetter
            .EmulatorType = venmEmulatorType
            .HostType = venmHostType
            .ShortName = strShortName
            .Note = strNote
        End With
        Return AddEmulatorConnectionByObject(objConnection)
    End Function

    ''' <summary>
    ''' Adds the connection under its letter (trimmed, upper case). A letter outside A-Z or
    ''' already taken returns False.
    ''' </summary>
    Public Function AddEmulatorConnectionByObject(ByVal objConnection As CEmulatorConnection) As Boolean
        On Error GoTo ErrorHandler

        AddEmulatorConnectionByObject = False
        If objConnection Is Nothing Then Exit Function

        objConnection.Letter = UCase(Trim(objConnection.Letter))
        If objConnection.Letter.Length <> 1 OrElse objConnection.Letter < "A" OrElse objConnection.Letter > "Z" Then Exit Function
        If Not LetterIsAvailable(objConnection.Letter) Then Exit Function

        Add(objConnection, objConnection.Letter)
        SetChanged(True)

        AddEmulatorConnectionByObject = True
        Exit Function

ErrorHandler:
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        AddEmulatorConnectionByObject = False
    End Function

    Public Sub DeleteEmulatorConnection(ByVal strLetter As String)
        If Not ItemExists(strLetter) Then Exit Sub
        Remove(strLetter)
        SetChanged(True)
    End Sub

    ''' <summary>
    ''' Changes the connection under strOldLetter; a new letter must be free. Only a change of
    ''' letter, emulator or host requires publishing.
    ''' </summary>
    Public Sub UpdateEmulatorConnection(ByVal strOldLetter As String, ByVal strNewLetter As String, ByVal venmEmulatorType As genmEmulatorType,
                                        ByVal venmHostType As genmHostType, ByVal strShortName As String, ByVal strNote As String,
                                        Optional ByVal blnUpdateNote As Boolean = True)
        Dim objConnection As CEmulatorConnection = EmulatorConnection(strOldLetter)
        If objConnection Is Nothing Then Exit Sub

        strNewLetter = UCase(Trim(strNewLetter))
        Dim blnLetterChanged As Boolean = Not String.Equals(objConnection.Letter, strNewLetter, StringComparison.OrdinalIgnoreCase)
        If blnLetterChanged AndAlso Not LetterIsAvailable(strNewLetter) Then Exit Sub

        Dim blnPublish As Boolean = blnLetterChanged OrElse objConnection.EmulatorType <> venmEmulatorType OrElse objConnection.HostType <> venmHostType
        With objConnection
            .EmulatorType = venmEmulatorType
            .HostType = venmHostType
            .ShortName = strShortName
            If blnUpdateNote Then .Note = strNote
        End With

        If blnLetterChanged Then
            Remove(strOldLetter)
            objConnection.Letter = strNewLetter
            Add(objConnection, strNewLetter)
        End If
        SetChanged(blnPublish)
    End Sub

    ''' <summary>
    ''' The first letter A-Z that no connection uses goes into strLetter; False when all are used.
    ''' </summary>
    Public Function GetNextAvailableLetter(ByRef strLetter As String) As Boolean
        For intAscii As Integer = Asc("A") To Asc("Z")
            If LetterIsAvailable(Chr(intAscii)) Then
                strLetter = Chr(intAscii)
                Return True
            End If
        Next
        Return False
    End Function

    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        strLetter = UCase(Trim(strLetter))
        Return strLetter <> "" AndAlso Not ItemExists(strLetter)
    End Function

    Public Shadows Function ToList() As List(Of CEmulatorConnection)
        Return CType(MyBase.BaseGetAllValues(GetType(CEmulatorConnection)), CEmulatorConnection()).ToList
    End Function

    Private Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
