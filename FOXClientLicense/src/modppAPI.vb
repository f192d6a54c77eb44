Imports LicenseEngine

''' <summary>
''' The pp_* calls into the licence-file library, with its result codes and the indices of the
''' licence-file fields. Each call hands on to the library's stand-in (stubs/LicenseEngine), which
''' refuses every one of them.
''' </summary>
Public Module modppAPI

    ''' <summary>
    ''' PP_SUCCESS is defined from PPCR_SUCCESS, so both are always 0 and a result check against
    ''' either name matches the same codes.
    ''' </summary>
    Public Const PPCR_SUCCESS As Integer = 0
    Public Const PP_SUCCESS As Integer = PPCR_SUCCESS
    ''' <summary>The answer FOXSession expects from pp_libtest(1518238629); the stand-in never gives it.</summary>
    Public Const PP_OKTEST As Integer = 9781407
    Public Const PPAPI_LIBRARY_MISMATCH As Integer = 1000
    Public Const PPAPI_LIBRARY_MISMATCH_UNKNOWN_ERR As Integer = 1001
    Public Const PPFS_APPLICATION As Integer = 0
    Public Const PPFT_LICENSE_FILE As Integer = 1
    ''' <summary>pp_lfopen's result for a licence file that does not exist.</summary>
    Public Const ERR_MISSING_FILE As Integer = 15
    Public Const ERR_FILE_ACCESS_DENIED As Integer = 16

    ' Fields of a licence file (FTSuite.lf and the RPA2 file). FOXSession writes 9 (RPA2 site licence)
    ' and 10 (run count) as literals; the other numbers only need to differ.
    Public Const gintVAR_COMPANY As Integer = 1
    Public Const gintVAR_EXPIRE_TYPE As Integer = 2
    Public Const gintVAR_EXP_DATE_HARD As Integer = 3
    Public Const gintVAR_LAN_LIMIT As Integer = 4
    Public Const gintVAR_LFGUID As Integer = 5
    Public Const gintVAR_UDEF_NUM_RPA2_SITE_LIC As Integer = 9
    Public Const gintVAR_UDEF_NUM_RUN_COUNT As Integer = 10
    Public Const gintVAR_UDEF_CHAR_ACTIVATION_METHOD As Integer = 11
    Public Const gintVAR_UDEF_CHAR_DOMAIN_NAME As Integer = 12
    Public Const gintVAR_UDEF_CHAR_LASTCHECKED As Integer = 13
    Public Const gintVAR_UDEF_CHAR_LICENSE_MODEL As Integer = 14
    Public Const gintVAR_UDEF_CHAR_LICENSE_PATH1 As Integer = 15
    Public Const gintVAR_UDEF_CHAR_LICENSE_PATH2 As Integer = 16
    Public Const gintVAR_UDEF_CHAR_MACHINE_NAME As Integer = 17
    Public Const gintVAR_UDEF_CHAR_PRODUCT_KEY As Integer = 18
    Public Const gintVAR_UDEF_DATE_LAST_CONTACT As Integer = 19
    ''' <summary>
    ''' Field 20 is also reached through PP_PREVENT_OFFLINE_USE below, so both names read and write
    ''' the same stored number.
    ''' </summary>
    Public Const gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE As Integer = 20
    Public Const gintVAR_UDEF_NUM_FEATURE_LICENSE_MODEL As Integer = 21
    Public Const gintVAR_UDEF_NUM_FTX_LIC_COUNT As Integer = 22
    Public Const gintVAR_UDEF_NUM_FTX_SITE_LIC As Integer = 23
    Public Const gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED As Integer = 24
    Public Const gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED As Integer = 25

    ' The same fields under the names FOXSession uses.
    Public Const PP_EXPIREMODE As Integer = gintVAR_EXPIRE_TYPE
    ''' <summary>
    ''' Each alias is defined from its gintVAR_ constant, so PP_EXPIREMODE is 2 and PP_RUN is 10,
    ''' and renumbering a field moves its alias with it.
    ''' </summary>
    Public Const PP_TOTAL_SUITE_LICENSES As Integer = gintVAR_LAN_LIMIT
    Public Const PP_TOTAL_FTX_LICENSES As Integer = gintVAR_UDEF_NUM_FTX_LIC_COUNT
    Public Const PP_FTX_SITELICENSE As Integer = gintVAR_UDEF_NUM_FTX_SITE_LIC
    Public Const PP_PREVENT_OFFLINE_USE As Integer = gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE
    Public Const PP_RUN As Integer = gintVAR_UDEF_NUM_RUN_COUNT

    ''' <summary>A seat semaphore: its file name and handle.</summary>
    Public Structure semInfo
        ''' <summary>
        ''' This is a StringBuilder, the same buffer type that pp_getvarchar fills, so text can be
        ''' written into it in place.
        ''' </summary>
        Public strbldFileName As System.Text.StringBuilder
        Public hwndSemiHandle As IntPtr
    End Structure

    ''' <summary>
    ''' The challenge goes through and the engine's answer comes back unchanged; comparing it with
    ''' PP_OKTEST is left to the caller.
    ''' </summary>
    Public Function pp_libtest(ByVal intChallenge As Integer) As Integer
        Return CLicenseEngine.pp_libtest(intChallenge)
    End Function

    ''' <summary>
    ''' The opened handle reaches the caller only through the ByRef ptrHandle. The return is the
    ''' engine's code as is, so a caller tells PP_SUCCESS, ERR_MISSING_FILE and
    ''' ERR_FILE_ACCESS_DENIED apart by comparing it.
    ''' </summary>
    Public Function pp_lfopen(ByVal strFileName As String, ByVal intFlags As Integer, ByVal intFileType As Integer, ByVal strPassword As String, ByRef ptrHandle As IntPtr) As Integer
        Return CLicenseEngine.pp_lfopen(strFileName, intFlags, intFileType, strPassword, ptrHandle)
    End Function

    ''' <summary>
    ''' The handle is passed ByVal, so this call cannot clear the caller's copy, such as
    ''' gptrPPLicFileHandle; resetting that is up to the caller.
    ''' </summary>
    Public Function pp_lfclose(ByVal ptrHandle As IntPtr) As Integer
        Return CLicenseEngine.pp_lfclose(ptrHandle)
    End Function

    ''' <summary>
    ''' Text comes back in the caller's StringBuilder because the return value carries the result
    ''' code; the caller creates sbValue beforehand.
    ''' </summary>
    Public Function pp_getvarchar(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal sbValue As System.Text.StringBuilder) As Integer
        Return CLicenseEngine.pp_getvarchar(ptrHandle, intVar, sbValue)
    End Function

    ''' <summary>
    ''' objValue is turned into text here: Nothing becomes an empty string and anything else its
    ''' ToString, so an Integer 5 is sent as "5".
    ''' </summary>
    Public Function pp_setvarchar(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal objValue As Object) As Integer
        Return CLicenseEngine.pp_setvarchar(ptrHandle, intVar, If(objValue Is Nothing, "", objValue.ToString()))
    End Function

    ''' <summary>
    ''' The number reaches the caller only through the ByRef intValue; the return is just the result
    ''' code.
    ''' </summary>
    Public Function pp_getvarnum(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByRef intValue As Integer) As Integer
        Return CLicenseEngine.pp_getvarnum(ptrHandle, intVar, intValue)
    End Function

    Public Function pp_setvarnum(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal intValue As Integer) As Integer
        Return CLicenseEngine.pp_setvarnum(ptrHandle, intVar, intValue)
    End Function

    ''' <summary>
    ''' The date comes back as three ByRef integers in month, day, year order, not as a Date.
    ''' </summary>
    Public Function pp_getvardate(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer) As Integer
        Return CLicenseEngine.pp_getvardate(ptrHandle, intVar, intMonth, intDay, intYear)
    End Function

    ''' <summary>
    ''' The parts are taken in the same month, day, year order as pp_getvardate, so parts read by
    ''' one can be passed to the other unchanged.
    ''' </summary>
    Public Function pp_setvardate(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal intMonth As Integer, ByVal intDay As Integer, ByVal intYear As Integer) As Integer
        Return CLicenseEngine.pp_setvardate(ptrHandle, intVar, intMonth, intDay, intYear)
    End Function

    Public Function pp_upddate(ByVal ptrHandle As IntPtr, ByVal intFlag As Integer) As Integer
        Return CLicenseEngine.pp_upddate(ptrHandle, intFlag)
    End Function

    ''' <summary>
    ''' This is a Sub whose four ByRef parts are its only output; unlike the field calls, no result
    ''' code comes back.
    ''' </summary>
    Public Sub pp_getdate(ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer, ByRef intDayOfWeek As Integer)
        CLicenseEngine.pp_getdate(intMonth, intDay, intYear, intDayOfWeek)
    End Sub

    ''' <summary>
    ''' The three date parts are ByRef, so whatever the engine writes replaces the caller's date;
    ''' nothing is returned to check.
    ''' </summary>
    Public Sub pp_adddays(ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer, ByVal intDays As Integer)
        CLicenseEngine.pp_adddays(intMonth, intDay, intYear, intDays)
    End Sub

    ''' <summary>
    ''' Takes a licence handle from pp_lfopen and gives back a separate semaphore handle through the
    ''' ByRef ptrSemaphoreHandle, which the caller keeps for pp_semclose.
    ''' </summary>
    Public Function pp_semopen(ByVal ptrLicenseHandle As IntPtr, ByVal intFlags As Integer, ByVal strPath As String, ByVal strPrefix As String, ByRef ptrSemaphoreHandle As IntPtr) As Integer
        Return CLicenseEngine.pp_semopen(ptrLicenseHandle, intFlags, strPath, strPrefix, ptrSemaphoreHandle)
    End Function

    ''' <summary>
    ''' Takes the semaphore handle from pp_semopen, not the licence handle; the licence file itself
    ''' is closed with pp_lfclose.
    ''' </summary>
    Public Function pp_semclose(ByVal ptrSemaphoreHandle As IntPtr) As Integer
        Return CLicenseEngine.pp_semclose(ptrSemaphoreHandle)
    End Function

End Module
