Option Strict On
Option Explicit On

Imports FOXCollection
Imports FOXCore
Imports FOXDiag
Imports FOXEnum

''' <summary>
''' The emulator connections of a project, keyed by their letter (A-Z). Adding, changing or
''' deleting one marks the project dirty and in need of publishing.
''' </summary>
Public Class CEmulatorConnections
    Inherits CLetterConnections(Of CEmulatorConnection)

    ''' <summary>
    ''' Backing field for Diag. AddEmulatorConnection hands this same object to each connection it
    ''' builds.
    ''' </summary>
    Private mobjDiag As CDiag

    Public Property Dirty As CDirty
    Public Property Publish As CPublish
    Public Property EmulatorDefs As CEmulatorDefs

    Public Sub New()
        ' Letter is the key the base collection looks connections up by and the value it rewrites
        ' when a connection's letter changes.
        MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
    End Sub

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As CDiag)
            ' Setting Diag also pushes the value onto every connection already held. A connection
            ' added later through AddEmulatorConnectionByObject keeps whatever Diag it came with;
            ' only AddEmulatorConnection copies mobjDiag onto it.
            mobjDiag = value
            For Each objConnection As CEmulatorConnection In Me
                objConnection.Diag = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Both overloads are Default, so coll(2) reads by position and coll("B") by letter. Pass the
    ''' letter as a String, since an Integer argument selects this positional overload.
    ''' </summary>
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
        ' TempConnection and the link fields keep their defaults (False and empty). The new
        ' connection is added by the same path as AddEmulatorConnectionByObject, so it returns the
        ' same result.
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
        Return AddConnection(objConnection)
    End Function

    Public Sub DeleteEmulatorConnection(ByVal strLetter As String)
        DeleteConnection(strLetter)
    End Sub

    ''' <summary>
    ''' Only a change of letter, emulator or host requires publishing.
    ''' </summary>
    Public Sub UpdateEmulatorConnection(ByVal strOldLetter As String, ByVal strNewLetter As String, ByVal venmEmulatorType As genmEmulatorType,
                                        ByVal venmHostType As genmHostType, ByVal strShortName As String, ByVal strNote As String,
                                        Optional ByVal blnUpdateNote As Boolean = True)
        Dim objConnection As CEmulatorConnection = EmulatorConnection(strOldLetter)
        ' The old values must be read before UpdateConnection overwrites them; compared
        ' afterwards, they would match. Example: changing only ShortName gives blnPublish False,
        ' so only Dirty is set, while changing HostType gives True. An unknown strOldLetter gives
        ' False.
        Dim blnPublish As Boolean = objConnection IsNot Nothing AndAlso (objConnection.EmulatorType <> venmEmulatorType OrElse objConnection.HostType <> venmHostType)
        UpdateConnection(strOldLetter, strNewLetter, Sub(o)
                                                         o.EmulatorType = venmEmulatorType
                                                         o.HostType = venmHostType
                                                         o.ShortName = strShortName
                                                         If blnUpdateNote Then o.Note = strNote
                                                     End Sub, blnPublish)
    End Sub

    Public Shadows Function ToList() As List(Of CEmulatorConnection)
        ' Shadows the base ToList so callers get typed items: BaseGetAllValues is asked for a
        ' CEmulatorConnection array, which is then turned into a List.
        Return CType(MyBase.BaseGetAllValues(GetType(CEmulatorConnection)), CEmulatorConnection()).ToList
    End Function

    ''' <summary>
    ''' Dirty is set on every change it is called for. RequiresPublishing is set only when
    ''' blnRequiresPublishing is True, which for an update comes from blnPublish. Either step is
    ''' skipped when its collaborator is Nothing.
    ''' </summary>
    Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
