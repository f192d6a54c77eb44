''' <summary>The edition record of the older server calls.</summary>
Public Class CEditionInfo_Legacy
    Public Property Diag As FOXDiag.CDiag
    Public Property EditionName As String = ""

    Public Sub Copy(ByVal objSource As CEditionInfo_Legacy)
        If objSource IsNot Nothing Then EditionName = objSource.EditionName
    End Sub
End Class
