''' <summary>The records the licence server answers with (see CLicense).</summary>
Public Module modLicenseConstants

    Public Structure ErrorInfo
        Public Number As Integer
        Public Description As String
    End Structure

    ''' <summary>A licence pool: the seats of a product key on one domain, machine and path.</summary>
    Public Structure LicensePoolInfo
        Public ID As Integer
        Public License As Integer
        Public FTXLicenses As Integer
        Public FTXSiteLicense As Boolean
        Public FoxBotLicenses As Integer
        Public FoxBotSiteLicense As Boolean
        Public BotflowActivated As Boolean
        Public Domain As String
        Public Machine As String
        Public Path As String
        Public infoError As ErrorInfo
    End Structure

    Public Structure ServerTimeInfo
        Public Year As Integer
        Public Month As Integer
        Public Day As Integer
        Public Hour As Integer
        Public Minute As Integer
        Public Second As Integer
        Public infoError As ErrorInfo
    End Structure

    ''' <summary>The current and the oldest supported version of a product.</summary>
    Public Structure ProductInfo
        Public CurVerMajor As Integer
        Public CurVerMinor As Integer
        Public CurVerRevision As Integer
        Public UnsupportedVerMajor As Integer
        Public UnsupportedVerMinor As Integer
        Public UnsupportedVerRevision As Integer
        Public Maintenance As Boolean
        Public infoError As ErrorInfo
    End Structure

    Public Structure UserInfo
        Public UserName As String
        Public infoError As ErrorInfo
    End Structure

    ''' <summary>A website declared for a product key.</summary>
    Public Structure WebsiteInfo
        Public WebsiteID As Integer
        Public WebsiteName As String
        Public DateLastChanged As Date
    End Structure

    ''' <summary>A botflow registered for a product key.</summary>
    Public Structure BotflowInfo
        Public BotflowID As Integer
        Public BotflowFileName As String
        Public Signature As String
        Public Domain As String
        Public MachineName As String
        Public DateLastChanged As Date
        Public ProductKeyID As Integer
    End Structure

End Module
