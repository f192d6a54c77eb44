Public Module modConstants_ProductInfo
    ''' <summary>
    ''' Product name
    ''' </summary>
    Public Const gstrPRODUCT_NAME_GENERIC As String = "Foxtrot"

    Public Const gstrPRODUCT_NAME_ADMINCENTER As String = "Foxtrot Administrator"
    Public Const gstrPRODUCT_NAME_FOXTROTONE As String = "FoxtrotOne"
    Public Const gstrPRODUCT_NAME_FOXTROT_RPA As String = "Foxtrot RPA"
    Public Const gstrPRODUCT_NAME_FOXTROTAT As String = "Foxtrot AT"
    Public Const gstrPRODUCT_NAME_FOXTROTLE As String = "Foxtrot Legacy"
    Public Const gstrPRODUCT_NAME_FOXTROTGT As String = "Foxtrot GT"
    Public Const gstrPRODUCT_NAME_FOXTROTGTI As String = "Foxtrot GTI"
    Public Const gstrPRODUCT_NAME_FOXTROTX As String = "Foxtrot Extender"
    Public Const gstrPRODUCT_NAME_FOXTROTX_ALVITRO As String = "Brinovo Enabler"
    Public Const gstrPRODUCT_NAME_FOXTROT_UNLOCKER As String = "Foxtrot Unlocker"
    Public Const gstrPRODUCT_NAME_LICENSE_MANAGER As String = "License Manager"
    Public Const gstrPRODUCT_NAME_FOXHUB As String = "FoxHub"

    Public Const gstrCOMPANY_SHORT_NAME As String = "Cytemex"
    Public Const gstrCOMPANY_LONG_NAME As String = "Cytemex UK Ltd"

    ''' <summary>
    ''' Company phone number. (General Area Code + Phone Number)
    ''' </summary>
    Public Const gstrCOMPANY_PHONE_LOCAL As String = "(555) 010-0100"

    Public Const gstrCOMPANY_PHONE_GENERAL As String = "1-800-555-0100"

    ''' <summary>
    ''' Company homepage (without http prefix)
    ''' </summary>
    Public Const gstrCOMPANY_SHORT_HOMEPAGE_URL As String = "www.vendor.example"
    ''' <summary>
    ''' Company homepage (with http prefix)
    ''' </summary>
    Public Const gstrCOMPANY_LONG_HOMEPAGE_URL As String = "https://www.vendor.example"

    ''' <summary>
    ''' Upgrade URL
    ''' </summary>
    Public Const gstrCOMPANY_UPGRADE_URL As String = "https://www.oldvendor.example/latestversion"

    ''' <summary>
    ''' Alvitro company short name
    ''' </summary>
    Public Const gstrALVITRO_COMPANY_SHORT_NAME As String = "Alvitro"

    ''' <summary>
    ''' Alvitro company long name
    ''' </summary>
    Public Const gstrALVITRO_COMPANY_LONG_NAME As String = "Alvitro, Inc."

    ''' <summary>
    ''' Alvitro Phone Support
    ''' </summary>
    Public Const gstrALVITRO_PHONE_SUPPORT As String = "1-800-555-0199  (1-800-555-0199)"

    ''' <summary>
    ''' Alvitro support Email
    ''' </summary>
    Public Const gstrALVITRO_SUPPORT_EMAIL As String = "support@partner.example"

    ''' <summary>
    ''' Alvitro support URL
    ''' </summary>
    Public Const gstrALVITRO_SUPPORT_URL As String = "http://www.partner.example/support"

    ''' <summary>
    ''' Alvitro support URL Text
    ''' </summary>
    Public Const gstrALVITRO_SUPPORT_URL_TEXT As String = "http://www.partner.example/support"

    ''' <summary>
    ''' Phone Support
    ''' </summary>
    Public Const gstrSUPPORT_PHONE As String = "1-800-555-0142"

    ''' <summary>
    ''' Support Email
    ''' </summary>
    Public Const gstrSUPPORT_EMAIL As String = "foxtrotsupport@vendor.example"

    ''' <summary>
    ''' Support URL
    ''' </summary>
    Public Const gstrSUPPORT_SHORT_URL As String = "www.vendor.example/foxtrotsupport"

    ''' <summary>
    ''' Support URL (with http prefix)
    ''' </summary>
    Public Const gstrSUPPORT_LONG_URL As String = "https://www.vendor.example/foxtrotsupport"

    ''' <summary>
    ''' Demo Video URL
    ''' </summary>
    Public Const gstrDEMO_VIDEO_URL As String = "http://www.oldvendor.example/productsServices/demovideo.aspx"

    ''' <summary>
    ''' Videos URL (with http prefix)
    ''' </summary>
    Public Const gstrVIDEOS_LONG_URL As String = "http://www.oldvendor.example/resources/videos"
    Public Const gstrVIDEOS_SHORT_URL As String = "www.oldvendor.example/resources/videos"

    Public Const gstrEDITIONCOMPARISONCHART_LONG_URL As String = "http://www.oldvendor.example/buy-foxtrot"
    Public Const gstrEDITIONCOMPARISONCHART_SHORT_URL As String = "www.oldvendor.example/buy-foxtrot"

    ''' <summary>
    ''' Product file name
    ''' Foxtrot Product File Names
    ''' </summary>
    Public Const gstrFOXTROTX_FILENAME As String = "FoxtrotExtender.exe"
    Public Const gstrADMIN_CENTER_FILENAME As String = "FoxtrotAdministrator.exe"
    Public Const gstrSYSTEM_INFO_FILENAME As String = "FoxtrotSystemInfo.exe"
    Public Const gstrHELP_FILENAME As String = "FoxtrotHelp.chm"
    Public Const gstrHELP_MGR_FILENAME As String = "FoxtrotHelp.chm"

    ''' <summary>
    ''' String Const: Project File Extension (Old)
    ''' </summary>
    Public Const gstrPROJECT_FILE_EXT_OLD As String = ".fsp"

    ''' <summary>
    ''' String Const: Project File Extension (Current)
    ''' </summary>
    Public Const gstrPROJECT_FILE_EXT_NEW As String = ".fox"
    ''' <summary>
    ''' String Const: RPA File Extension (New)
    ''' </summary>
    Public Const gstrPROJECT_FILE_EXT_RPA As String = ".rpa"

    ''' <summary>
    ''' String Const: Project Temp File Path (Template)
    ''' </summary>
    Public Const gstrPROJECT_TEMP_FILE_PATH As String = "C:\ProgramData\Foxtrot Suite\"
    ''' <summary>
    ''' String Const: Diagnostic View File Extension
    ''' </summary>
    Public Const gstrDIAGNOSTIC_VIEW_FILE_EXT As String = ".dvw"
    Public Const gstrUIA_DIAGNOSTIC_VIEW_FILE_EXT As String = ".dvwu"
    Public Const gstrUIA_DIAGNOSTIC_VIEW_FILE_AS_TEXT_EXT As String = ".txt"

    Public Const gstrSAP_DIAGNOSTIC_VIEW_FILE_EXT As String = ".mdb"
    Public Const gstrSAP_DIAGNOSTIC_VIEW_FILE_AS_TEXT_EXT As String = ".txt"

    ''' <summary>
    ''' EULA file name for various Foxtrot editions
    ''' </summary>
    Public Const gstrEULA_ENTERPRISE_FILENAME As String = "EULA_Enterprise.rtf"
    Public Const gstrEULA_NON_ENTERPRISE_FILENAME As String = "EULA_NonEnterprise.rtf"
    Public Const gstrEULA_TRIAL_FILENAME As String = "EULA_Trial.rtf"

    Public Const gstrDEFAULT_TASK_NAME As String = "New Task"
    Public Const gstrDEFAULT_TASK_DESCRIPTION As String = "This is the default task."
    ''' <summary>
    ''' AES encryption key: This key will hard-coded and compiled in FInstManager.exe and used for encrypting and decrypting install info.
    ''' </summary>
    Public Const gstrFOXTROT_MASTER_CYPHER_KEY As String = "<ENCRYPTION_KEY>"
    Public gstrPRODUCT_NAME_FOXTROT As String = "Foxtrot RPA"
End Module
