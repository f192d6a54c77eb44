' STAND-IN for the licence-file library that FOXClientLicense.modppAPI's pp_* calls hand on to
' (a native DLL that is not part of this project). It ALWAYS REFUSES: it is not that library, so
' its self-test answers no challenge, and it opens no licence file and no seat semaphore; every
' read or write reports an error. Only the calendar helpers (pp_getdate, pp_adddays) work.

''' <summary>The pp_* entry points of the licence-file library, each refusing.</summary>
Public NotInheritable Class CLicenseEngine

    ''' <summary>Result of every refused call, and of pp_libtest whatever it is given.</summary>
    Public Const REFUSED As Integer = -1
    ''' <summary>pp_lfopen's result for a licence file that does not exist.</summary>
    Public Const FILE_NOT_FOUND As Integer = 15

    Private Sub New()
    End Sub

    Public Shared Function pp_libtest(ByVal intChallenge As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_lfopen(ByVal strFileName As String, ByVal intFlags As Integer, ByVal intFileType As Integer, ByVal strPassword As String, ByRef ptrHandle As IntPtr) As Integer
        ptrHandle = IntPtr.Zero
        If String.IsNullOrEmpty(strFileName) OrElse Not IO.File.Exists(strFileName.Replace("\"c, IO.Path.DirectorySeparatorChar)) Then Return FILE_NOT_FOUND
        Return REFUSED
    End Function

    Public Shared Function pp_semopen(ByVal ptrLicenseHandle As IntPtr, ByVal intFlags As Integer, ByVal strPath As String, ByVal strPrefix As String, ByRef ptrSemaphoreHandle As IntPtr) As Integer
        ptrSemaphoreHandle = IntPtr.Zero
        Return REFUSED
    End Function

    Public Shared Function pp_semclose(ByVal ptrSemaphoreHandle As IntPtr) As Integer
        Return REFUSED
    End Function

    ' No handle is ever open, so closing, reading, writing and stamping one all fail.
    Public Shared Function pp_lfclose(ByVal ptrHandle As IntPtr) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_getvarchar(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal sbValue As Text.StringBuilder) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_setvarchar(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal strValue As String) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_getvarnum(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByRef intValue As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_setvarnum(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal intValue As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_getvardate(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_setvardate(ByVal ptrHandle As IntPtr, ByVal intVar As Integer, ByVal intMonth As Integer, ByVal intDay As Integer, ByVal intYear As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Function pp_upddate(ByVal ptrHandle As IntPtr, ByVal intFlag As Integer) As Integer
        Return REFUSED
    End Function

    Public Shared Sub pp_getdate(ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer, ByRef intDayOfWeek As Integer)
        Dim dteToday As Date = Date.Today
        intMonth = dteToday.Month : intDay = dteToday.Day : intYear = dteToday.Year : intDayOfWeek = dteToday.DayOfWeek
    End Sub

    Public Shared Sub pp_adddays(ByRef intMonth As Integer, ByRef intDay As Integer, ByRef intYear As Integer, ByVal intDays As Integer)
        Dim dteDate As Date = New Date(intYear, intMonth, intDay).AddDays(intDays)
        intMonth = dteDate.Month : intDay = dteDate.Day : intYear = dteDate.Year
    End Sub

End Class
