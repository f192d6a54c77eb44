' Rebuilds the shared bot session table when running in bot mode, so it holds one row per licensed
' bot and this bot's row carries its identity and environment. The method composes this session's
' identifier and frees licenses first. It then refreshes the caller's recordset and, unless a site
' license is in force, trims or pads the row count to the licensed total. Under the mass-license
' type it walks every row, claims its own and blanks another session's row only when that row's
' semaphore file under the license server's System folder is absent; other types write only the
' row at this bot's license number. Errors are logged and skipped instead of ending the method.
Option Strict Off
Option Explicit On
Imports DAO
Imports System.Threading
Imports FOXEnum
Imports FOXConstants
Imports FOXDiag
Partial Public Class CSession
	Implements FOXSession.IControlCore
	Implements IDisposable
	Implements ISession
    ''' <summary>
    ''' The recordset is passed ByRef and is the caller's own object: it is requeried, edited and,
    ''' on a normal finish, left on its first row. Nothing is done to it when licensing is ignored,
    ''' when bot mode is off or when the caller passes Nothing.
    ''' </summary>
    Private Sub ReInitFoxBotSessionRecord(ByRef mobjRecordSet As Recordset)

        Dim lngIndex As Integer
        ' Holds the semaphore path for the row being visited; a row whose file exists is treated
        ' as a session still in process and is left as it is.
        Dim strSemaphoreFile As String
        ' Reused first for the text after the dot in a row's SessionID and then for its
        ' zero-padded three-digit form.
        Dim strDigitStr As String
        ' Integer parsed from the digits after the dot in a row's SessionID.
        Dim longSemNum As Integer
        Dim strVersion As String
        Dim strApplication As String
        Dim lngErrNumber As Integer
        Dim strErrDescription As String

        ' Every runtime error jumps to Error_Handler, which logs it and resumes at the following
        ' statement, so one failing step does not stop the later steps.
        On Error GoTo Error_Handler
        If Not mobjDiag Is Nothing Then
            'BTS-413 09/26/2022
            If mobjDiag.IsTraceOn Then
                ' Entry is traced only when a diagnostics object exists and tracing is on; the
                ' same two-level guard wraps every trace call in the method.
                mobjDiag.AddTraceEnter(System.Reflection.MethodInfo.GetCurrentMethod())
            End If
        End If
        ' Leaves through Exit Sub, which skips ExitProc, so on this path no trace exit is recorded
        ' and the cursor is not touched.
        If mobjBuildDef.IgnoreLicensing Then 'BTS-674 10/28/2020
            Exit Sub
        End If
        ' Outside bot mode the whole body is skipped and control falls through to ExitProc.
        If mobjLicActivationHelper.BotMode Then
            ' This label is what a claimed row stores in its Application field.
            strApplication = gstrPRODUCT_NAME_FOXTROT & " (Bot Mode)"
            ' The wait cursor is put back to the default in ExitProc, which the normal path and
            ' the handler's resumed flow both reach.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Builds an eight-character identifier from the managed thread id and the bot license
            ' number, zero-padded by keeping the rightmost eight characters: thread 12 and license
            ' 3 join to "000000012.3", which becomes "000012.3". Longer thread ids lose leading
            ' digits. Val of this value is the validity test used later, so a zero result means no
            ' row is claimed.
            SessionID = Right("0000000" & Math.Abs(Thread.CurrentThread.ManagedThreadId) & "." & mintBotLicNum, 8)
            'BTS-413 09/26/2022
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Me.SessionID = '" & Me.SessionID & "'")
                End If
            End If
            'BTS-413 09/26/2022
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE calling FreeLicenses().")
                End If
            End If
            ' Called before any row of the table is read or written.
            FreeLicenses()
            'BTS-413 09/26/2022
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER calling FreeLicenses().")
                End If
            End If
            If Not (mobjRecordSet Is Nothing) Then
                'BTS-413 09/26/2022
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "mobjRecordset is NOT Nothing.")
                    End If
                End If
                With mobjRecordSet
                    ' Requery picks up rows written by other sessions; MoveLast then MoveFirst
                    ' makes DAO visit every row so RecordCount is complete for the comparisons
                    ' below, and leaves the cursor on the first row.
                    .Requery()
                    .MoveLast()
                    .MoveFirst()
                    ' LockEdits False selects optimistic locking, so a row is locked only while
                    ' Update writes it rather than from Edit onward.
                    .LockEdits = False
                    ' With a site license the row count is left as it is and the existing rows are
                    ' used unchanged.
                    If Not mobjLicActivationHelper.FoxBotSiteLic Then
                        'RecordCount compare and adjust
                        If .RecordCount > mobjLicActivationHelper.TotalFoxBotLicenses Then
                            ' Remove Excess LicenseNumbers
                            'BTS-413 09/26/2022
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Found extra records in the FoxBot Session table which should be deleted.")
                                End If
                            End If
                            ' Rows are removed from the end, so the lowest positions, which are
                            ' the ones compared to license numbers, survive; with 7 rows and 5
                            ' licenses the last row is deleted twice.
                            While .RecordCount > mobjLicActivationHelper.TotalFoxBotLicenses
                                ' MoveLast is repeated on each pass because after Delete the
                                ' deleted row is no longer a valid current row.
                                .MoveLast()
                                .Delete()
                            End While
                        ElseIf .RecordCount < mobjLicActivationHelper.TotalFoxBotLicenses Then
                            ' Add the extra License Numbers
                            'BTS-413 09/26/2022
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Adding extra records to the FoxBot Session table.")
                                End If
                            End If
                            ' Each AddNew and Update pair raises RecordCount by one, so with 3
                            ' rows and 5 licenses two rows are added.
                            While .RecordCount < mobjLicActivationHelper.TotalFoxBotLicenses
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE adding ONE new record to FoxBot Sessions table.")
                                    End If
                                End If
                                .AddNew()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER adding ONE new record to FoxBot Sessions table.")
                                    End If
                                End If
                                ' A new row gets a null SessionID, which the mass-license walk
                                ' below reads as empty and replaces with a placeholder for its
                                ' position.
                                .Fields("SessionID").Value = System.DBNull.Value
                                .Update()
                            End While
                        Else
                            'BTS-413 09/26/2022
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "The Session table contains exactly the correct number of records.")
                                End If
                            End If
                        End If
                    End If
                    ' *---------------------------------------------------------------
                    ' * Initialize each Session record with the appropriate values.
                    ' *---------------------------------------------------------------
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE initializing each record in the Session table with proper values.")
                        End If
                    End If
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE calling .Requery().")
                        End If
                    End If
                    ' The second requery reflects the rows just added or deleted, and MoveLast and
                    ' MoveFirst again complete the count and put the cursor on the first row
                    ' before the walk.
                    .Requery()
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER calling .Requery().")
                        End If
                    End If
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE calling .MoveLast().")
                        End If
                    End If
                    .MoveLast()
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER calling .MoveLast().")
                        End If
                    End If
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE calling .MoveFirst().")
                        End If
                    End If
                    .MoveFirst()
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER calling .MoveFirst().")
                        End If
                    End If
                    ' Mass-license mode visits every row; other license types jump straight to
                    ' this bot's row in the Else branch.
                    If mobjWorkstation.LicenseType = genmLicenseType.FoxBotMassLicense Then
                        Do Until .EOF
                            ' A null field becomes an empty string through DBNull's ToString, so
                            ' null, empty and all-blank IDs all take this branch.
                            If String.IsNullOrEmpty(.Fields("SessionID").Value.ToString.Trim) Then
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "String.IsNullOrEmpty() returned True.")
                                    End If
                                End If
                                ' The placeholder is saved before the semaphore lookup, which
                                ' reads the ID back from the field and so parses the new value.
                                .Edit()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE setting SessionID field value.")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE attempting to retrieve the .AbsolutePosition property value.")
                                        ' Reading AbsolutePosition here only feeds the trace and
                                        ' does not move the cursor.
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), ".AbsolutePosition='" & .AbsolutePosition.ToString & "'")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER attempting to retrieve the .AbsolutePosition property value.")
                                    End If
                                End If
                                ' The placeholder is the row's zero-based position after
                                ' "000000.", cut to eight characters: position 5 gives "000000.5",
                                ' position 12 gives "00000.12". Its suffix after the dot names the
                                ' row's semaphore file.
                                .Fields("SessionID").Value = Right("000000." & .AbsolutePosition, 8)
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER setting SessionID field value.")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE updating SessionID field value.")
                                    End If
                                End If
                                .Update()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER updating SessionID field value.")
                                    End If
                                End If
                            Else
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "String.IsNullOrEmpty() returned False.")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Field (SessionID) value='" & .Fields("SessionID").Value.ToString & "'")
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), ".AbsolutePosition='" & .AbsolutePosition.ToString & "'")
                                    End If
                                End If
                            End If
                            ' *-----------------------------------------------------------------------
                            ' * Determine the current Session's Semaphore File.
                            ' *-----------------------------------------------------------------------
                            For lngIndex = 1 To Len(.Fields("SessionID").Value)
                                ' Leaves lngIndex on the first dot, which is 7 for "000012.3". The
                                ' field value is an Object, and passing it to Len and Mid relies
                                ' on Option Strict Off.
                                If Mid(.Fields("SessionID").Value, lngIndex, 1) = "." Then Exit For
                            Next lngIndex
                            strDigitStr = .Fields("SessionID").Value
                            ' Takes the text after the dot: for "000012.3", Mid from position 8
                            ' for 8 minus 7 characters gives "3".
                            strDigitStr = Mid(strDigitStr, lngIndex + 1, Len(strDigitStr) - lngIndex)
                            ' CInt makes "3" and "003" the same number; a suffix that is not
                            ' numeric raises an error, which goes through Error_Handler.
                            longSemNum = CInt(strDigitStr)
                            ' D3 pads to at least three digits: 3 becomes "003" and 12 becomes
                            ' "012", while 1000 or more keeps all its digits.
                            strDigitStr = longSemNum.ToString("D3")
                            ' For "003" the path ends in System\RPA2003.net under the license
                            ' server path.
                            strSemaphoreFile = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\RPA2" & strDigitStr & ".net")
                            'BTS-413 09/26/2022
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "strSemaphoreFile='" & strSemaphoreFile & "'")
                                End If
                            End If
                            'BTS-413 09/26/2022
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Val(Me.SessionID)='" & Val(Me.SessionID) & "'")
                                    mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "(.AbsolutePosition = mintSemNum)=" & ((.AbsolutePosition = mintSemNum).ToString))
                                End If
                            End If
                            ' A row is claimed only when this session's ID has a nonzero numeric
                            ' value and the row's zero-based position equals mintBotLicNum; for
                            ' "000012.3", Val gives 12.3, so the row at position 3 is claimed.
                            ' Every other row goes to the Else branch.
                            If ((Val(Me.SessionID) <> 0) AndAlso (.AbsolutePosition = mintBotLicNum)) Then
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Session number is valid (" & Val(Me.SessionID) & ") and we encountered the record for THIS Session number (" & .AbsolutePosition.ToString & ").")
                                    End If
                                End If
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE placing the Session record into Edit mode.")
                                    End If
                                End If
                                ' The claimed row is overwritten whatever it held; no semaphore
                                ' check is made for it.
                                .Edit()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER placing the Session record into Edit mode.")
                                    End If
                                End If
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE populating the Session record.")
                                    End If
                                End If
                                ' Fills the row with this session's identifier plus machine, user,
                                ' application and environment details read at the moment of the
                                ' call.
                                .Fields("SessionID").Value = Me.SessionID
                                .Fields("Workstation").Value = mobjCore.Generic_Environment.GetLocalComputerName
                                .Fields("Domain").Value = mobjCore.Generic_Environment.GetDomainName
                                .Fields("IPAddress").Value = mobjFTWin32.GetLocalIPAddress
                                .Fields("WindowsUsername").Value = mobjCore.Generic_Environment.GetWindowsUsername
                                .Fields("Application").Value = strApplication
                                ' Version is major.minor with the build appended only when above
                                ' zero: 5.2 with build 0 gives "5.2", with build 17 gives
                                ' "5.2.17".
                                strVersion = CStr(mobjSessionSettings.ExeVersionMajor) & "." & CStr(mobjSessionSettings.ExeVersionMinor)
                                If mobjSessionSettings.ExeVersionBuild > 0 Then strVersion = strVersion & "." & CStr(mobjSessionSettings.ExeVersionBuild)
                                .Fields("Version").Value = strVersion
                                ' SessionStartTime is stored as text from the current time, while
                                ' LastReported below receives a Date value.
                                .Fields("SessionStartTime").Value = CStr(Now())
                                .Fields("OSName").Value = mobjCore.Generic_Environment.GetOSName
                                .Fields("OSVersion").Value = mobjCore.Generic_Environment.GetOSVersion
                                .Fields("BrowserName").Value = mobjCore.Generic_Environment.GetIEName
                                .Fields("BrowserVersion").Value = mobjCore.Generic_Environment.GetIEVersion()
                                .Fields("LastReported").Value = Now()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER populating the Session record.")
                                    End If
                                End If
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE applying changes to the Session record.")
                                    End If
                                End If
                                .Update()
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER applying changes to the Session record.")
                                    End If
                                End If
                            Else
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Session number is invalid or we have not encountered the record for THIS Session number.")
                                    End If
                                End If
                                ' *------------------------------------------------------------------------
                                ' * If the Session number is invalid or we have not encountered the record
                                ' * for THIS Session number then we get down to this point, so we need to
                                ' * determine if the Session is in process before we clear the record.
                                ' *------------------------------------------------------------------------
                                strDigitStr = .Fields("SessionID").Value
                                ' Reuses lngIndex from the dot search above on the same field
                                ' value, so this yields the same suffix and the same semaphore
                                ' path for the row.
                                strDigitStr = Mid(strDigitStr, lngIndex + 1, Len(strDigitStr) - lngIndex)
                                longSemNum = CInt(strDigitStr)
                                strDigitStr = longSemNum.ToString("D3")
                                ' *-----------------------------------------------------------------------
                                ' * Obtain the Semaphore File pathname.
                                ' *-----------------------------------------------------------------------
                                strSemaphoreFile = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\RPA2" & strDigitStr & ".net")
                                'BTS-413 09/26/2022
                                If Not mobjDiag Is Nothing Then
                                    If mobjDiag.IsTraceOn Then
                                        mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "strSemaphoreFile='" & strSemaphoreFile & "'")
                                    End If
                                End If
                                ' An existing semaphore file marks the row as a session still in
                                ' process, so it is kept; only rows without the file are cleared.
                                If Not mobjFTWin32.FileExists(strSemaphoreFile) Then
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE placing the Session record into Edit mode.")
                                        End If
                                    End If
                                    .Edit()
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER placing the Session record into Edit mode.")
                                        End If
                                    End If
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE clearing all Session record fields.")
                                        End If
                                    End If
                                    ' The ID goes back to the positional placeholder, so the
                                    ' cleared row's suffix still names its own position and maps
                                    ' to the same semaphore file name on a later pass.
                                    .Fields("SessionID").Value = Right("000000." & .AbsolutePosition, 8)
                                    ' SessionHistoryID is reset to zero and every other listed
                                    ' field, including the time fields, to an empty string.
                                    .Fields("SessionHistoryID").Value = 0
                                    .Fields("Workstation").Value = ""
                                    .Fields("Domain").Value = ""
                                    .Fields("IPAddress").Value = ""
                                    .Fields("AppUsername").Value = ""
                                    .Fields("WindowsUsername").Value = ""
                                    .Fields("Application").Value = ""
                                    .Fields("Version").Value = ""
                                    .Fields("Project").Value = ""
                                    .Fields("CurrentTask").Value = ""
                                    .Fields("Database").Value = ""
                                    .Fields("RunStatus").Value = ""
                                    .Fields("SpeedPerMin").Value = ""
                                    .Fields("RecsRemaining").Value = ""
                                    .Fields("TimeRemaining").Value = ""
                                    .Fields("SessionStartTime").Value = ""
                                    .Fields("OSName").Value = ""
                                    .Fields("OSVersion").Value = ""
                                    .Fields("BrowserName").Value = ""
                                    .Fields("BrowserVersion").Value = ""
                                    .Fields("LastReported").Value = ""
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER clearing all Session record fields.")
                                        End If
                                    End If
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE applying changes to the Session record.")
                                        End If
                                    End If
                                    ' With LockEdits False, the row is locked only for the
                                    ' duration of this Update.
                                    .Update()
                                    'BTS-413 09/26/2022
                                    If Not mobjDiag Is Nothing Then
                                        If mobjDiag.IsTraceOn Then
                                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER applying changes to the Session record.")
                                        End If
                                    End If
                                End If
                            End If
                            ' Advances after every row, whether claimed, cleared or kept, until
                            ' EOF ends the walk.
                            .MoveNext()
                        Loop
                    Else
                        ' Moves the cursor straight to a zero-based position, so license number 3
                        ' edits the fourth row; no semaphore check is made and the row is
                        ' overwritten whatever it held.
                        .AbsolutePosition = mintBotLicNum
                        'BTS-413 09/26/2022
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "FoxBot site License Absolute Position ->" & .AbsolutePosition.ToString)
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "Session number is valid (" & Val(Me.SessionID) & ") and we encountered the record for THIS Session number (" & .AbsolutePosition.ToString & ").")
                                'BTS-674 10/10/2020
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE placing the Session record into Edit mode.")
                            End If
                        End If
                        .Edit()
                        'BTS-413 09/26/2022
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER placing the Session record into Edit mode.")
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE populating the Session record.")
                            End If
                        End If
                        ' Writes the same fields from the same sources as the claimed-row branch
                        ' of the mass-license walk, so both paths leave a claimed row in the same
                        ' shape.
                        .Fields("SessionID").Value = Me.SessionID
                        .Fields("Workstation").Value = mobjCore.Generic_Environment.GetLocalComputerName
                        .Fields("Domain").Value = mobjCore.Generic_Environment.GetDomainName
                        .Fields("IPAddress").Value = mobjFTWin32.GetLocalIPAddress
                        .Fields("WindowsUsername").Value = mobjCore.Generic_Environment.GetWindowsUsername
                        .Fields("Application").Value = strApplication
                        strVersion = CStr(mobjSessionSettings.ExeVersionMajor) & "." & CStr(mobjSessionSettings.ExeVersionMinor)
                        If mobjSessionSettings.ExeVersionBuild > 0 Then strVersion = strVersion & "." & CStr(mobjSessionSettings.ExeVersionBuild)
                        .Fields("Version").Value = strVersion
                        .Fields("SessionStartTime").Value = CStr(Now())
                        .Fields("OSName").Value = mobjCore.Generic_Environment.GetOSName
                        .Fields("OSVersion").Value = mobjCore.Generic_Environment.GetOSVersion
                        .Fields("BrowserName").Value = mobjCore.Generic_Environment.GetIEName
                        .Fields("BrowserVersion").Value = mobjCore.Generic_Environment.GetIEVersion()
                        .Fields("LastReported").Value = Now()
                        'BTS-413 09/26/2022
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER populating the Session record.")
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "BEFORE applying changes to the Session record.")
                            End If
                        End If
                        .Update()
                        'BTS-413 09/26/2022
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then
                                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER applying changes to the Session record.")
                            End If
                        End If
                    End If
                    ' The final requery with MoveLast and MoveFirst hands the caller a refreshed
                    ' recordset with a complete count, positioned on its first row.
                    .Requery()
                    .MoveLast()
                    .MoveFirst()
                    'BTS-413 09/26/2022
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod(), "AFTER initializing each record in the Session table with proper values.")
                        End If
                    End If
                End With
            End If
        End If

' Reached by falling out of the main body, including after the handler has resumed and execution
' has run on to here.
ExitProc:
            ' Errors from here on are ignored, so restoring the cursor and tracing the exit cannot
            ' jump back into Error_Handler.
            On Error Resume Next
            ' Runs even when bot mode was off and the wait cursor was never set.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            If mobjDiag Is Nothing Then
                'BTS-413 09/26/2022
            Else
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceExit(System.Reflection.MethodInfo.GetCurrentMethod())
                End If
            End If
            ' Keeps execution from falling through into Error_Handler.
            Exit Sub

Error_Handler:
            ' Number and description are captured before any other call can change the Err object.
            lngErrNumber = Err.Number
            strErrDescription = Err.Description
            Select Case lngErrNumber
                ' This error number resumes silently at the next statement, with no trace and no
                ' printed message.
                Case 3021
                    Resume Next
                Case Else
            End Select
            ' Every other error is traced when tracing is on and always passed to MyPrintErr.
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
                End If
            End If
            MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod(), lngErrNumber, strErrDescription)
            ' Execution continues with the statement after the one that failed, so the method runs
            ' on to ExitProc instead of stopping at the first error.
            Resume Next
        End Sub

    End Class
