Option Strict On
Option Explicit On

Imports FOXDiag
Imports FOXEnum

''' <summary>
''' One saved emulator connection of a project: a letter (A-Z) naming an emulator type and host
''' that the HLLAPI actions address.
''' </summary>
Public Class CEmulatorConnection

    Public Property Diag As CDiag
    Public Property Letter As String = String.Empty
    Public Property EmulatorType As genmEmulatorType
    Public Property HostType As genmHostType
    Public Property ShortName As String = String.Empty
    Public Property Note As String = String.Empty
    ''' <summary>
    ''' Set while only actions not yet kept use the connection; such a connection is not saved.
    ''' </summary>
    Public Property TempConnection As Boolean
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    Public Sub CopyFromEmulatorConnectionObject(ByVal objSource As CEmulatorConnection)
        If objSource Is Nothing Then Exit Sub
        With objSource
            Diag = .Diag
            Letter = .Letter
            EmulatorType = .EmulatorType
            HostType = .HostType
            ShortName = .ShortName
            Note = .Note
            TempConnection = .TempConnection
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
        End With
    End Sub

End Class
