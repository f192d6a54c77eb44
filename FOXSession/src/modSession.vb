''' <summary>
''' The process-wide settings the session and its starter share: product and build flags copied
''' from the build definition, the machine name and the help file paths.
''' </summary>
Public Module modSession
    Public gblnFoxtrotX As Boolean
    Public gblnDistributor As Boolean
    Public gblnDistributorMode As Boolean
    Public gblnIgnore_Licensing As Boolean
    Public gblnIgnore_Login As Boolean
    Public gblnPrerelease As Boolean
    Public gblnShow_Prerelease_Msg As Boolean
    Public gblnApply_Hard_Expiration_Date As Boolean
    Public gdtHard_Expiration_Date As Date
    Public gblnAllowAutoActivation As Boolean
    Public gintAutoActivationDays As Integer
    Public gblnOverrideProductVersionMaintenanceFlag As Boolean
    Public gstrLocalMachineName As String = ""
    Public gintComputerID As Integer
    Public gstrHelpFilePath As String = ""
    Public gstrMgrHelpFilePath As String = ""

    ''' <summary>
    ''' The partner build flag, kept under the licence module's name.
    ''' </summary>
    Public Property gblnAlviTroBrinovoBuild As Boolean
        Get
            Return FOXClientLicense.modLicense.gblnAlviTroContentverseBuild
        End Get
        Set(value As Boolean)
            FOXClientLicense.modLicense.gblnAlviTroContentverseBuild = value
        End Set
    End Property
End Module
