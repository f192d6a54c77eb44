''' <summary>
''' The process-wide settings the session and its starter share: product and build flags copied
''' from the build definition, the machine name and the help file paths.
''' </summary>
Public Module modSession
    Public gblnFoxtrotX As Boolean
    Public gblnDistributor As Boolean
    Public gblnDistributorMode As Boolean
    Public gblnAlviTroBrinovoBuild As Boolean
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
End Module
