' Keeps a shared DAO Session table of license slots in step with this running instance, declares
' the session's event delegate signatures, and passes one project event on to the session's
' listeners. Both ReInit routines build SessionID from the thread id and a slot number, requery
' and walk the recordset, give rows with an empty SessionID a position-based placeholder, and
' write this machine's details into the row that matches the slot number. ReInitSuiteSessionRecord
' also resizes the table to TotalSuiteLicenses and blanks rows whose FTESnnn.net file is missing
' under LicenseSvrPath. mintFTXLicNum or mintSemNum must be set before the matching routine runs,
' and both routines return early when IgnoreLicensing is set.
Imports VB = Microsoft.VisualBasic
Imports System.Threading
Imports System.Windows.Forms
Imports System.Math
Imports System.Reflection

Imports FOXConstants.modConstants_ProductInfo
Imports FOXClientLicense

Partial Public Class CSession

#Region "Class Level Variable Declarations..."

#End Region

#Region "Events Declarations..."

    ''' <summary>
    ''' Each handler receives only plain values or project objects, so listeners never get a
    ''' reference to the session; a task is named by its GUID here, along with the action indexes
    ''' the listener should select.
    ''' </summary>
    Public Delegate Sub ActionsInTaskModifiedEventHandler(ByVal strTaskGUID As String, ByVal lstActionIndexesToBeSelected As List(Of Integer))
    Public Delegate Sub AfterClearAfterTaskEventHandler(ByVal strTaskName As String)
    Public Delegate Sub AfterClearBeforeTaskEventHandler(ByVal strTaskName As String)
    Public Delegate Sub AfterClearErrorTaskEventHandler(ByVal strTaskName As String)
    Public Delegate Sub AfterCloseDatabaseEventHandler(ByVal strTableName As String)
    Public Delegate Sub AfterCloseProjectEventHandler(ByVal blnShowHomeScreen As Boolean)
    Public Delegate Sub AfterConnectionDeletedEventHandler(ByVal venmViewCenterView As FOXEnum.genmViewCenterView, ByVal strConnectionLetter As String)
    Public Delegate Sub AfterOpenDatabaseEventHandler(ByVal strNewTableName As String)
    Public Delegate Sub AfterOpenProjectEventHandler(ByVal strProjectName As String)
    Public Delegate Sub AfterSaveProjectEventHandler()
    Public Delegate Sub AfterSetAfterTaskEventHandler(ByVal strTaskName As String)
    Public Delegate Sub AfterSetBeforeTaskEventHandler(ByVal strTaskName As String)
    ''' <summary>
    ''' ByRef lets a handler assign a different CTask to the argument, and the raiser sees that
    ''' assignment if it passed a variable.
    ''' </summary>
    Public Delegate Sub AfterSetCurrentTaskEventHandler(ByRef objTask As FOXProject.CTask)
    Public Delegate Sub AfterSetErrorTaskEventHandler(ByVal strTaskName As String)
    Public Delegate Sub BasicTargetingToggledEventHandler()
    Public Delegate Sub BeepEventHandler()

#End Region

#Region "Generic Interface Modification routine for Session Object"
    ''' <summary>
    ''' Claims the table row for this instance's license number: the row at zero-based
    ''' AbsolutePosition mintFTXLicNum - 1 gets this session's ID and environment values. Other rows
    ''' are touched only when their SessionID is null, and then they only get a placeholder ID.
    ''' Unlike ReInitSuiteSessionRecord, it neither resizes the table nor frees rows.
    ''' </summary>
    Private Sub ReInitFTXSessionRecord(ByRef mobjRecordSet As DAO.Recordset)
        Dim objPreviousCursor As Cursor = Cursors.Default
        Dim strThisSemName As String = String.Empty
        Dim strTempAppName As String = String.Empty

        On Error GoTo ErrorHandler
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
        End If

        ' With licensing ignored, nothing is written and the cursor is left as it was.
        If mobjBuildDef.IgnoreLicensing Then
            Exit Sub
        End If

        'Show the cursor as busy, we're checking the FoxTrot X license ...
        objPreviousCursor = Cursor.Current 'save old cursor (restore to this later)
        ' The earlier cursor has already been saved, so only a real change is made, and the
        ' restore at the end can compare against it.
        If Cursor.Current <> System.Windows.Forms.Cursors.WaitCursor Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        End If

        ' Zero-padding and then keeping the right 8 characters gives a fixed-width ID. For
        ' example, thread 12 and license 3 give "000000012.3" and then "000012.3". A long thread
        ' id loses its leading digits: thread 123456 and license 10 give "23456.10".
        SessionID = Right("0000000" & Abs(Thread.CurrentThread.ManagedThreadId) & "." & mintFTXLicNum, 8)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Me.SessionID = '" & SessionID)
        End If

        ' With no recordset the table is skipped, but the cursor restore and trace exit below
        ' still run.
        If mobjRecordSet Is Nothing Then
            'Nothing can be done...
        Else
            'Initialize EACH record in Session table with proper values...
            With mobjRecordSet
                Call .Requery() 'Refresh recordset so our reset of values will be visible to other apps also

                ' MoveLast makes DAO fill the recordset so that AbsolutePosition is reliable
                ' during the walk. On an empty table it raises error 3021, which the handler
                ' resumes past.
                .MoveLast()
                .MoveFirst()   'ALLFTS-1568
                'Now go though the entire table and update all semaphore values with proper values...
                While Not .EOF()
                    ' A null ID becomes "000000." plus the zero-based position, cut to 8
                    ' characters. Position 4 gives "000000.4", and position 12 gives "00000.12".
                    If VB.IsDBNull(.Fields("SessionID").Value) Then
                        .Edit() 'Put record in edit mode...

                        .Fields("SessionID").Value = Right("000000" & "." & .AbsolutePosition, 8)

                        .Update() 'Must be called BEFORE moving to another record!!!
                    End If
                    ' Val of this session's own ID, such as 12.3 for "000012.3", is 0 only when
                    ' the digits are all zero. When it is nonzero, license number N claims the row
                    ' at position N - 1, so license 1 takes the first row.
                    If Val(SessionID) <> 0 Then
                        If .AbsolutePosition = mintFTXLicNum - 1 Then
                            .Edit() 'Put record in edit mode...
                            .Fields("SessionID").Value = SessionID
                            .Fields("IPAddress").Value = mobjFTWin32.GetLocalIPAddress(0)         'Update value
                            .Fields("WindowsUsername").Value = mobjCore.Generic_Environment.GetWindowsUsername()     'Update value
                            ' The product-name constant is used unless gblnFoxtrotX is set. In
                            ' that case one of two fixed names is chosen by
                            ' gblnAlviTroBrinovoBuild.
                            If gblnFoxtrotX = False Then
                                strTempAppName = gstrPRODUCT_NAME_FOXTROT
                            Else
                                'Set app name per specification
                                If gblnAlviTroBrinovoBuild = True Then
                                    strTempAppName = "Brinovo Enabler"
                                Else
                                    strTempAppName = "Foxtrot Extender"
                                End If

                            End If
                            .Fields("Application").Value = strTempAppName

                            ' The build part is added only when it is positive. Major 2, minor 4
                            ' and build 0 give "2.4", while build 7 gives "2.4.7".
                            strThisSemName = mobjSessionSettings.ExeVersionMajor & "." & mobjSessionSettings.ExeVersionMinor
                            If mobjSessionSettings.ExeVersionBuild > 0 Then strThisSemName = strThisSemName & "." & mobjSessionSettings.ExeVersionBuild
                            .Fields("Version").Value = strThisSemName       'Update value

                            ' SessionStartTime is stored as the string form of the local time,
                            ' while LastReported below receives the Date value itself.
                            .Fields("SessionStartTime").Value = CStr(Now())  'Re-initialize and update the value

                            .Fields("OSName").Value = mobjCore.Generic_Environment.GetOSName                         'Re-initialize and update the value
                            .Fields("OSVersion").Value = mobjCore.Generic_Environment.GetOSVersion                      'Re-initialize and update the value
                            .Fields("BrowserName").Value = mobjCore.Generic_Environment.GetIEName()          'Re-initialize and update the value
                            .Fields("BrowserVersion").Value = mobjCore.Generic_Environment.GetIEVersion() 'Re-initialize and update the value
                            .Fields("LastReported").Value = Now()

                            .Update() 'Must be called BEFORE moving to another record!!!
                        End If
                    End If
                    .MoveNext()
                End While
                ' The recordset is requeried again after the walk, and MoveLast/MoveFirst leave it
                ' fully populated and on the first row for later readers.
                Call .Requery() 'Refresh recordset so our reset of values will be visible to other apps also

                .MoveLast()
                .MoveFirst()   'ALLFTS-1568
            End With
        End If

        ' From here on, a failure while restoring the cursor or writing the exit trace is skipped
        ' instead of going to ErrorHandler.
        On Error Resume Next 'ADDED FOR ALLFTS-1080- DUE TO IF FOXTROT PART OF LOG SERVER, UNABLE TO LOAD PART OF FOXTROT MAY OCCUR DUE TO COLLISION OF LOG ELEMENT.

        'Restore the cursor's previous state...
        If Cursor.Current <> objPreviousCursor Then System.Windows.Forms.Cursor.Current = objPreviousCursor 'restore cursor

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        End If
        Exit Sub

ErrorHandler:
        Dim lintErrNum As Integer = Err.Number
        Dim lstrErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        End If
        ' 3021 is DAO's no-current-record error, raised for example by MoveLast on an empty table.
        ' It is traced but not passed to MyPrintErr.
        If lintErrNum = 3021 Then
            Resume Next
        End If
        ' Any other error is reported, and Resume Next continues at the statement after the
        ' failing one. So a failure inside the loop skips only that single step, and the walk goes
        ' on.
        Call FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Makes the Session table hold exactly TotalSuiteLicenses rows, writes this session into the
    ''' row at zero-based position mintSemNum, and resets any other row whose FTES semaphore file is
    ''' missing. Rows whose semaphore file exists are left as they are.
    ''' </summary>
    Private Sub ReInitSuiteSessionRecord(ByRef mobjRecordSet As DAO.Recordset)
        Dim lintI As Integer = 0
        Dim strSemaphoreFile As String = String.Empty
        Dim lstrThisSemNumStr As String = String.Empty
        Dim lintThisSemNumNum As Integer = 0
        Dim strThisSemName As String = String.Empty
        Dim strTempAppName As String = String.Empty    'Stores the application name.

        On Error GoTo ErrorHandler
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod)
        End If

        ' The exit trace is written here because this early return bypasses the common exit path
        ' below.
        If mobjBuildDef.IgnoreLicensing Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
            End If
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Built as in ReInitFTXSessionRecord, but from mintSemNum. Thread 12 and semaphore 5 give
        ' "000012.5".
        SessionID = Right("0000000" & Abs(Thread.CurrentThread.ManagedThreadId) & "." & mintSemNum, 8)
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Me.SessionID = '" & SessionID & "'")
        End If

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling FreeLicenses().")
        End If
        ' FreeLicenses runs after SessionID is set and before the table is read, so the walk below
        ' sees whatever state it leaves.
        FreeLicenses()
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER calling FreeLicenses().")
        End If

        If mobjRecordSet Is Nothing Then
            'Nothing can be done...
        Else
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "mobjRecordset is NOT Nothing.")
            End If
            With mobjRecordSet
                .Requery()  'Refresh recordset
                .MoveLast()
                .MoveFirst()   'ALLFTS-1568
                ' Optimistic locking: a row is locked only while Update runs, not for the whole
                ' time between Edit and Update.
                .LockEdits = False
                ' The row count is forced to match TotalSuiteLicenses. For example, 5 rows with 3
                ' licenses lose the last 2, and 2 rows with 4 licenses gain 2 new rows.
                If .RecordCount() > mobjLicActivationHelper.TotalSuiteLicenses Then
                    'We need to delete the extra records...
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Found extra records in the Session table which should be deleted.")
                    End If
                    ' Rows are always removed from the end, so the rows at lower positions, and
                    ' the slot numbers tied to them, stay in place.
                    While .RecordCount > mobjLicActivationHelper.TotalSuiteLicenses
                        .MoveLast()
                        .Delete()
                    End While
                ElseIf .RecordCount() < mobjLicActivationHelper.TotalSuiteLicenses Then
                    'We need to ADD new records...
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Adding extra records to the Session table.")
                    End If
                    While .RecordCount < mobjLicActivationHelper.TotalSuiteLicenses
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE adding ONE new record to Sessions table.")
                        End If
                        ' New rows get a null SessionID on purpose, so the walk below gives each
                        ' one a placeholder ID from its position.
                        .AddNew()
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER adding ONE new record to Sessions table.")
                        End If
                        .Fields("SessionID").Value = System.DBNull.Value
                        .Update() 'Must be called BEFORE moving to another record!!!
                    End While

                Else
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Session table contains exactly the correct number of records.")
                    End If
                End If
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE initializing each record in the Session table with proper values.")
                End If
                'Initialize EACH record in Session table with proper values...
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling .Requery().")
                End If
                .Requery() 'Refresh recordset so our reset of values will be visible to other apps also
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER calling .Requery().")
                End If

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling .MoveLast().")
                End If
                .MoveLast()
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER calling .MoveLast().")
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE calling .MoveFirst().")
                End If
                .MoveFirst()   'ALLFTS-1568
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER calling .MoveFirst().")
                End If

                'Now go though the entire table and update all Session ID values with proper values...
                Dim lintQ As Integer
                While Not .EOF()
                    ' DBNull.ToString returns an empty string, so null, empty and all-blank IDs
                    ' all take this branch.
                    If String.IsNullOrEmpty(.Fields("SessionID").Value.ToString.Trim()) Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "String.IsNullOrEmpty() returned True.")
                        End If
                        .Edit() 'Put record in edit mode...
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE setting SessionID field value.")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE attempting to retrieve the .AbsolutePosition property value.")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, ".AbsolutePosition='" & .AbsolutePosition.ToString & "'")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER attempting to retrieve the .AbsolutePosition property value.")
                        End If

                        .Fields("SessionID").Value = Right("000000" & "." & .AbsolutePosition, 8)
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER setting SessionID field value.")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE updating SessionID field value.")
                        End If
                        .Update() 'Must be called BEFORE moving to another record!!!
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER updating SessionID field value.")
                        End If
                    Else
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "String.IsNullOrEmpty() returned False.")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Field (SessionID) value='" & .Fields("SessionID").Value.ToString & "'")
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, ".AbsolutePosition='" & .AbsolutePosition.ToString & "'")
                        End If

                    End If

                    'Get semaphore file name...
                    lintQ = Len(.Fields("SessionID").Value)
                    ' Finds the first "." in the row's ID. Mid then takes the rest as the slot
                    ' number: in "000000.4" the dot is at 7, and the 1 character after it is "4".
                    For lintI = 1 To lintQ
                        If Mid$(CStr(.Fields("SessionID").Value), lintI, 1) = "." Then Exit For
                    Next lintI
                    lstrThisSemNumStr = CStr(.Fields("SessionID").Value)
                    lstrThisSemNumStr = Microsoft.VisualBasic.Mid$(lstrThisSemNumStr, lintI + 1, Microsoft.VisualBasic.Len(lstrThisSemNumStr) - lintI)
                    ' The number is padded to three digits for the file name: "4" becomes "004",
                    ' and "12" from "00000.12" becomes "012".
                    lintThisSemNumNum = CInt(lstrThisSemNumStr)
                    lstrThisSemNumStr = lintThisSemNumNum.ToString("D3")

                    ' Each slot has a semaphore file under LicenseSvrPath named by that padded
                    ' number, such as System\FTES004.net for slot 4.
                    strSemaphoreFile = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\FTES" & lstrThisSemNumStr & ".net")

                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "strSemaphoreFile='" & strSemaphoreFile & "'")
                    End If

                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Val(Me.SessionID)='" & CStr(Val(SessionID)) & "'")
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "(.AbsolutePosition = mintSemNum)=" & (.AbsolutePosition = mintSemNum).ToString)
                    End If
                    ' Semaphore number N claims the row at position N, with no minus one as in
                    ' ReInitFTXSessionRecord. The row is claimed only if this session's own ID has
                    ' a nonzero Val.
                    If Val(SessionID) <> 0 AndAlso .AbsolutePosition = mintSemNum Then
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Session number is valid (" & CStr(Val(SessionID)) & ") and we encountered the record for THIS Session number (" & .AbsolutePosition.ToString & ").")
                        End If

                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE placing the Session record into Edit mode.")
                        End If
                        .Edit() 'Put record in edit mode...
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER placing the Session record into Edit mode.")
                        End If
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE populating the Session record.")
                        End If
                        ' This session's ID replaces whatever the row held, including a
                        ' placeholder or another instance's ID. The environment values below then
                        ' describe this machine.
                        .Fields("SessionID").Value = SessionID
                        .Fields("Workstation").Value = mobjCore.Generic_Environment.GetLocalComputerName()      'Update value
                        .Fields("Domain").Value = mobjCore.Generic_Environment.GetDomainName()                     'Update value
                        .Fields("IPAddress").Value = mobjFTWin32.GetLocalIPAddress(0)      'Update value
                        .Fields("WindowsUsername").Value = mobjCore.Generic_Environment.GetWindowsUsername()    'Update value
                        If gblnFoxtrotX = False Then
                            strTempAppName = gstrPRODUCT_NAME_FOXTROT
                        Else
                            'Set app name per specification
                            If gblnAlviTroBrinovoBuild = True Then
                                strTempAppName = "Brinovo Enabler"
                            Else
                                strTempAppName = "Foxtrot Extender"
                            End If
                        End If
                        .Fields("Application").Value = strTempAppName       'Update value
                        strThisSemName = mobjSessionSettings.ExeVersionMajor _
                                & "." & mobjSessionSettings.ExeVersionMinor

                        ' CInt makes the comparison numeric. As in the other routine, a build of 0
                        ' leaves it out of the version string.
                        If CInt(mobjSessionSettings.ExeVersionBuild) > 0 Then
                            strThisSemName = strThisSemName & "." & mobjSessionSettings.ExeVersionBuild
                        End If
                        .Fields("Version").Value = strThisSemName           'Update value
                        .Fields("SessionStartTime").Value = CStr(Now())     'Re-initialize and update the value
                        .Fields("OSName").Value = mobjCore.Generic_Environment.GetOSName                           'Re-initialize and update the value
                        .Fields("OSVersion").Value = mobjCore.Generic_Environment.GetOSVersion                     'Re-initialize and update the value
                        .Fields("BrowserName").Value = mobjCore.Generic_Environment.GetIEName()          'Re-initialize and update the value
                        .Fields("BrowserVersion").Value = mobjCore.Generic_Environment.GetIEVersion() 'Re-initialize and update the value
                        .Fields("LastReported").Value = Now()                                          'Re-initialize and update the value
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER populating the Session record.")
                        End If
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE applying changes to the Session record.")
                        End If
                        .Update() 'Must be called BEFORE moving to another record!!!
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER applying changes to the Session record.")
                        End If


                    Else
                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Session number is invalid or we have not encountered the record for THIS Session number.")
                        End If
                        ' Every other row, and this session's own row when Val(SessionID) is 0,
                        ' has its slot number read again from the ID that is now stored, so that
                        ' its own semaphore file can be checked.
                        lstrThisSemNumStr = CStr(.Fields("SessionID").Value)
                        lstrThisSemNumStr = Microsoft.VisualBasic.Mid$(lstrThisSemNumStr, lintI + 1, Microsoft.VisualBasic.Len(lstrThisSemNumStr) - lintI)
                        lintThisSemNumNum = CInt(lstrThisSemNumStr)
                        lstrThisSemNumStr = lintThisSemNumNum.ToString("D3")

                        strSemaphoreFile = mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "System\FTES" & lstrThisSemNumStr & ".net")

                        If Not mobjDiag Is Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "strSemaphoreFile='" & strSemaphoreFile & "'")
                        End If
                        'If the .NET file does not exist then the session number is no longer in use, thus freeing...
                        If mobjFTWin32.FileExists(strSemaphoreFile) = False Then 'Freed a semaphore...
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE placing the Session record into Edit mode.")
                            End If
                            .Edit() 'Put record in edit mode...
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER placing the Session record into Edit mode.")
                            End If
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE clearing all Session record fields.")
                            End If
                            ' Clearing the row makes a freed slot look like a newly added one: it
                            ' gets a position-based placeholder ID, blank text fields, and
                            ' SessionHistoryID 0.
                            .Fields("SessionID").Value = Right("000000" & "." & .AbsolutePosition, 8)
                            .Fields("SessionHistoryID").Value = 0               'Clear value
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
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER clearing all Session record fields.")
                            End If
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "BEFORE applying changes to the Session record.")
                            End If
                            .Update() 'Must be called BEFORE moving to another record!!!
                            If Not mobjDiag Is Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER applying changes to the Session record.")
                            End If

                        End If
                    End If
                    ' Moving on without an open Edit is safe here, because each branch above has
                    ' already called Update.
                    .MoveNext()
                End While

                ' The walk ends by requerying, which picks up the additions, deletions and edits
                ' above, and by moving first so that readers start at the first row.
                .Requery() 'Refresh recordset so our reset of values will be visible to other apps also
                'ALLFTS-84
                .MoveLast()
                .MoveFirst()   'ALLFTS-1568
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AFTER initializing each record in the Session table with proper values.")
                End If

            End With
        End If

        ' As in ReInitFTXSessionRecord, a failure while resetting the cursor or tracing the exit
        ' is not routed to ErrorHandler.
        On Error Resume Next 'ADDED FOR ALLFTS-1080- DUE TO IF FOXTROT PART OF LOG SERVER, UNABLE TO LOAD PART OF FOXTROT MAY OCCUR DUE TO COLLISION OF LOG ELEMENT.

        ' The cursor is set back to the default one, not to whatever cursor was shown before the
        ' call.
        System.Windows.Forms.Cursor.Current = Cursors.Default
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod)
        End If
        Exit Sub

ErrorHandler:
        Dim lintErrNum As Integer = Err.Number
        Dim lstrErrDesc As String = Err.Description
        ' Here 3021 is resumed before any trace is written, so an empty-table move leaves no error
        ' trace.
        If lintErrNum = 3021 Then
            Resume Next
        End If
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        End If
        ' Other errors are reported and then skipped one statement at a time, so the resize loops
        ' and the walk keep going after a failure.
        Call FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        Resume Next
    End Sub

#End Region

    Private Sub mobjProject_ReassignFtpConnectionEvent() Handles mobjProject.ReassignFtpConnectionEvent
    End Sub

    'This event is fired off any time the project publish property is changed.
    Private Sub mobjProject_ProjectPublishChanged(ByVal blnPublish As Boolean, ByVal blnNewProject As Boolean, ByVal blnRaiseEvents As Boolean) Handles mobjProject.ProjectPublishChanged
        On Error GoTo ErrorHandler

        ' Passes the project's publish change on to listeners of the session with the same three
        ' arguments, so they need not subscribe to the project itself.
        RaiseEvent ProjectPublishChanged(blnPublish, blnNewProject, blnRaiseEvents)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim lintErrNum As Integer = Err.Number
        Dim lstrErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        End If
        ' A failure in a session event handler is reported, and Resume Next returns control to the
        ' project without raising anything further.
        Call FOXDiag.modDiag.MyPrintErr(MethodBase.GetCurrentMethod, lintErrNum, lstrErrDesc)
        Resume Next
    End Sub
End Class
