''' <summary>A released version of a product, as the licence server lists it.</summary>
Public Class CVersionInfo
    Public Property Diag As FOXDiag.CDiag
    Public Property MajorVersion As Integer
    Public Property MinorVersion As Integer
    Public Property RevisionVersion As Integer
    Public Property ReleaseDate As Date
    Public Property Blacklisted As Boolean
    Public Property OfficialVersion As Boolean
End Class

''' <summary>The versions of a product, indexed from 1.</summary>
Public Class CVersionInfos
    Private mlstVersions As New List(Of CVersionInfo)

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CVersionInfo
        Get
            Return mlstVersions(intIndex - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstVersions.Count
        End Get
    End Property

    Public Sub Add(ByVal objVersionInfo As CVersionInfo)
        mlstVersions.Add(objVersionInfo)
    End Sub
End Class
