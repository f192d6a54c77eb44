#If TARGET_OS_WINDOWS Then

Imports FOXConstants
Imports FOXDiag
Imports FOXEnum
Imports FOXTimer
#If TARGET_OS_WINDOWS Then
Imports FOXWin32
Imports FOXWin32API
#End If

Partial Public Class CLicenseActivationHelper

    Implements IDisposable

    '==================================
    ' M E M B E R   V A R I A B L E S 
    '==================================


    ''' <summary>
    ''' Records the last contact date for one product key. The server date is tried first and the
    ''' local PC date is the fallback. Either way the licence file is written with the chosen month,
    ''' day and year. Runtime errors are logged and are not raised to the caller.
    ''' </summary>
    Public Sub UpdateLastContactDate(ByVal strLicensePath As String, ByVal strProductKey As String)

'Comment: ===================================================================================================================================
'Sub: UpdateLastContactDate
'Desc: Updates the line 'LastContactDate=M/D/Y' in the License File in the Current User's Temp folder ('FTSuite.lf').
'Params: strLicensePath, strProductKey
'Calls: CLicense.QueryLicenseServerDateTime(), CLicense. SetLastContactDate(), CProtPlusLicenseHelper.UpdateLicFile_LastContactDate()
'Comment: ===================================================================================================================================

        '--------------------------------------------------------------
        ' Declare local variables
        '--------------------------------------------------------------
        Dim lngMonth As Integer
        Dim lngDay As Integer
        Dim lngYear As Integer
        ' Taken once and passed to every trace call in this method.
        Dim lngThreadID As Integer
        Dim udtServerTime As ServerTimeInfo
        Dim udtError As ErrorInfo
        Dim blnObtainedDateFromServer As Boolean
        Dim dtmLocalDate As Date
        Dim objCProtPlusLicenceHelper As CProtPlusLicenseHelper


        '--- Get Thread ID (for BMNet calls). ---
        lngThreadID = System.Threading.Thread.CurrentThread.ManagedThreadId

        '--- Init values. ---
        udtServerTime = Nothing
        udtError = Nothing
        objCProtPlusLicenceHelper = Nothing

        ' Errors raised above this line, such as reading the thread ID, are not routed to
        ' LocalError.
        On Error GoTo LocalError

        '-----------
        ' Trace Code
        '-----------
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Default, lngThreadID)


        '--- Init values. ---
        blnObtainedDateFromServer = False

        '------------------------------------------------------------------------------
        ' Check if License Activation Server is reachable. If so, then obtain Date from 
        ' it by firing the QueryLicenseServerDateTime() method.
        '------------------------------------------------------------------------------
        If (mobjLicenseActivation.IsActivationServerReachable) Then

            '-----------
            ' Trace Code
            '-----------
            If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Bef -> Call to QueryLicenseServerDateTime()", 0, 0, False, genmTraceLineColor.Default, True, False, lngThreadID)

            '------------------------------------------------------------------------------
            ' NOTE: The reason why we increase the Timeout to 10 seconds here is b/c this
            ' method is also called on Startup. For all other times, the default Timeout
            ' of 5 seconds should be fine.
            '------------------------------------------------------------------------------
            mobjLicenseActivation.Timeout = 10000
            udtServerTime = Nothing
            ' udtServerTime is filled by the call. On failure its infoError holds the number and
            ' text logged below.
            If (mobjLicenseActivation.QueryLicenseServerDateTime(udtServerTime)) Then
                ' The flag is set as soon as the server answers, so the local PC date is not used
                ' even if SetLastContactDate then fails.
                blnObtainedDateFromServer = True
                lngMonth = udtServerTime.Month
                lngDay = udtServerTime.Day
                lngYear = udtServerTime.Year

                '-----------
                ' Trace Code
                '-----------
                If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Aft -> Call to QueryLicenseServerDateTime() -> Succeeded -> Date = M/D/Y(" & udtServerTime.Month & "/" & _
                                  udtServerTime.Day & "/" & udtServerTime.Year & ") -> Time = H:M:S(" & udtServerTime.Hour & ":" & udtServerTime.Minute & ":" & udtServerTime.Second & ")", 0, 0, False, genmTraceLineColor.Default, True, False, lngThreadID)


                '--- Revert back to the default Timeout. ---
                mobjLicenseActivation.Timeout = 5000

                '------------------------------------------------------------------------------
                ' Once we successfully obtain the Date from the License Activation Server,
                ' Update the LastContactDate property in the LicenseActivation Class with it.
                '------------------------------------------------------------------------------
                If (mobjLicenseActivation.SetLastContactDate(strProductKey, lngMonth, lngDay, lngYear, udtError)) Then

                    '-----------
                    ' Trace Code
                    '-----------
                    If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Aft -> Call to SetLastContactDate(" & strProductKey & ") -> Succeeded -> LastContactDate(" & lngMonth & "/" & lngDay & "/" & lngYear & ")", 0, 0, _
                                  False, genmTraceLineColor.Default, True, False, lngThreadID)

                Else

                    '-----------
                    ' Trace Code
                    '-----------
                    If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Aft -> Call to SetLastContactDate(" & strProductKey & ") -> Returned FALSE -> Error: " & udtError.Number & "; Err Desc: " & udtError.Description, 0, _
                                  0, False, genmTraceLineColor.Default, True, False, lngThreadID)

                End If

            Else

                '-----------
                ' Trace Code
                '-----------
                If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Aft -> Call to QueryLicenseServerDateTime() -> Failed -> Error " & udtServerTime.infoError.Number & ": '" & udtServerTime.infoError.Description & "'", 0, 0, _
                               False, genmTraceLineColor.Default, True, False, lngThreadID)
            End If

        End If

        '------------------------------------------------------------------------------
        ' If we didn't successfully obtain the Date from the License Activation Server,
        ' then get it from the local PC (system).
        '------------------------------------------------------------------------------
        If (blnObtainedDateFromServer = False) Then
            ' Used only when the server was unreachable or the query failed. Month, Day and Year
            ' split the local date into the three integers that the file update takes.
            dtmLocalDate = Now
            lngMonth = Month(dtmLocalDate)
            lngDay = DateAndTime.Day(dtmLocalDate)
            lngYear = Year(dtmLocalDate)

            '-----------
            ' Trace Code
            '-----------
            If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Obtain Date from Local PC -> M/D/Y(" & lngMonth & "/" & lngDay & "/" & lngYear & ")", 0, 0, _
                           False, genmTraceLineColor.Default, True, False, lngThreadID)
        End If

        '------------------------------------------------------------------------------
        ' Update LastContactDate with the the Date obtained from the Server or 
        ' local system for the License File (FTSuite.lf) for the Current User.
        '------------------------------------------------------------------------------
        objCProtPlusLicenceHelper = New CProtPlusLicenseHelper
        ' The file helper is given the Win32 helper, licence and diag objects this class holds, so
        ' its work and tracing go through them.
        objCProtPlusLicenceHelper.FTWin32Helper = mobjFTWin32Helper
        objCProtPlusLicenceHelper.LicenseActivation = mobjLicenseActivation
        objCProtPlusLicenceHelper.Diag = mobjDiag
        ' Runs whether the date came from the server or the PC, and whether SetLastContactDate
        ' succeeded or not.
        If (objCProtPlusLicenceHelper.UpdateLicFile_LastContactDate(strLicensePath, lngMonth, lngDay, lngYear)) Then

            '-----------
            ' Trace Code
            '-----------
            If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Successfully updated the License File (FTSuite.lf) with the Last Contact Date -> M/D/Y(" & lngMonth & "/" & lngDay & "/" & lngYear & ")", 0, 0, _
                           False, genmTraceLineColor.Default, True, False, lngThreadID)

        Else

            '-----------
            ' Trace Code
            '-----------
            If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodInfo.GetCurrentMethod, "Failed to update the License File (FTSuite.lf) with the Last Contact Date -> M/D/Y(" & lngMonth & "/" & lngDay & "/" & lngYear & ")", 0, 0, _
                           False, genmTraceLineColor.Default, True, False, lngThreadID)

        End If

LocalExit:
        ' From here on an error in cleanup or tracing is skipped, so control never goes back to
        ' LocalError.
        On Error Resume Next

        '--- Clean up memory ---
        udtServerTime = Nothing
        objCProtPlusLicenceHelper = Nothing
        udtError = Nothing
        ' Without a diag object there is no trace exit to write.
        If (mobjDiag Is Nothing) Then Exit Sub

        '--- Only add Trace Exit if Tracing is ON (for performance). ---
        If (mobjDiag.IsTraceOn) Then mobjDiag.AddTraceExit(Reflection.MethodInfo.GetCurrentMethod, 0, genmTraceLineColor.Default, lngThreadID)
        ' Stops the normal path from falling through into the error handler below.
        Exit Sub

LocalError:
        ' Err is read into locals first, before the trace and print calls can change it.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        '--- Log/Display error. ---
        If (Not mobjDiag Is Nothing) Then If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription, 0, genmTraceLineColor.ErrorText, -1)
        Call MyPrintErr(Reflection.MethodInfo.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' Execution continues with the statement after the one that failed, so an error in one
        ' step does not stop the later steps or the file update.
        Resume Next
    End Sub

End Class

#End If
