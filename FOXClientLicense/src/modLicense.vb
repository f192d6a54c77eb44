''' <summary>Licence state shared by the session, the programs and the licence helpers.</summary>
Public Module modLicense

    Public Const FT_LIC_FILE_NAME As String = "FTSuite.lf"
    Public Const RPA2_LIC_FILE_NAME As String = "RPA2.lf"
    Public Const BACKUP_LICENSE_FILE_NAME As String = "FTSuite.bak"
    ''' <summary>Expire types of a licence file: 'N' is a full licence, anything else a trial.</summary>
    Public Const MANUAL_LICENSE_EXP_TYPE As String = "N"
    Public Const TRIAL_LICENSE_EXP_TYPE As String = "D"

    ''' <summary>Trace colour of the notes about an opened licence file.</summary>
    Public Const vbOpenedFileColorTrace As FOXEnum.genmTraceLineColor = FOXEnum.genmTraceLineColor.enmTraceYellow

    Public gblnAlviTroContentverseBuild As Boolean
    Public ghwndFTAppHandle As IntPtr
    Public DemoMode As Boolean
    Public gblnLicensed As Boolean
    Public gblnSingleSeat As Boolean
    Public gintExpireMode As Integer
    Public gptrPPLicFileHandle As IntPtr
    Public gptrPPRPA2FileHandle As IntPtr
    Public gptrSemaphoreFileHandle As IntPtr

End Module
