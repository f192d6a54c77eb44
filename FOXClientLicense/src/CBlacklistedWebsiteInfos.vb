''' <summary>A website no edition may target.</summary>
Public Class CBlacklistedWebsiteInfo
    Public Property WebsiteName As String = ""
End Class

''' <summary>The blacklisted websites of a product, indexed from 1.</summary>
Public Class CBlacklistedWebsiteInfos
    Private mlstWebsites As New List(Of CBlacklistedWebsiteInfo)

    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As CBlacklistedWebsiteInfo
        Get
            Return mlstWebsites(intIndex - 1)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mlstWebsites.Count
        End Get
    End Property

    Public Sub Add(ByVal objWebsite As CBlacklistedWebsiteInfo)
        mlstWebsites.Add(objWebsite)
    End Sub
End Class
