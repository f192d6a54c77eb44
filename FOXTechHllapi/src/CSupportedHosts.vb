Option Strict On
Option Explicit On

Imports FOXCollection
Imports FOXEnum

''' <summary>
''' One host (mainframe, AS400...) that an emulator definition can reach, with the text that
''' identifies it. A disabled host is left out when definitions clash.
''' </summary>
Public Class CSupportedHost

    Public Property HostName As String = String.Empty
    Public Property HostType As genmHostType = genmHostType.Unknown
    Public Property SearchCriteria As String = String.Empty
    Public Property Enabled As Boolean = True

End Class

''' <summary>
''' The supported hosts of one emulator definition, at positions 1 to Count.
''' </summary>
Public Class CSupportedHosts
    Inherits CGeneric_Collection

    Default Public ReadOnly Property Item(ByVal intPositionIndex As Integer) As CSupportedHost
        Get
            Return CType(MyBase.ItemByIndex(intPositionIndex), CSupportedHost)
        End Get
    End Property

End Class
