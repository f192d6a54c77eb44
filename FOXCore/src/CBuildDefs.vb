Imports FOXEnum

''' <summary>
''' The build definitions by build type; the one asked for is made on first use.
''' </summary>
Public Class CBuildDefs
    Private ReadOnly mdicBuildDefs As New Dictionary(Of genmFoxtrotBuildType, CBuildDef)

    Default Public ReadOnly Property Item(ByVal venmBuildType As genmFoxtrotBuildType) As CBuildDef
        Get
            If Not mdicBuildDefs.ContainsKey(venmBuildType) Then mdicBuildDefs(venmBuildType) = New CBuildDef With {.BuildType = venmBuildType}
            Return mdicBuildDefs(venmBuildType)
        End Get
    End Property
End Class
