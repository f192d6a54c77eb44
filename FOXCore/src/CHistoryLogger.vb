Imports DAO
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports FOXEnum
Imports FOXEncryption
Imports FOXDiag
Imports FOXWin32
Imports FOXWin32API

''' <summary>
''' Writes session and event history into a DAO database. StartSessionHistoryRecord sets the path
''' and session ID that the other methods use. Errors are passed to MyPrintErr and never raised to
''' the caller.
''' </summary>
Public Class CHistoryLogger
    Private mobjHistoryEventDefs As CHistoryLogger_EventDefs
    Private mblnHistoryLoggingIsOn As Boolean
    Private mblnHistoryLoggingIsAllowed As Boolean

    Private mstrHistoryLogPath As String
    Private mintSessionHistoryID As Integer
    Private mdatSessionStartTime As Date

    Public Sub New()
        On Error GoTo ErrorHandler

        mobjHistoryEventDefs = New CHistoryLogger_EventDefs
        ' LogHistory writes only while both this flag and mblnHistoryLoggingIsAllowed are True.
        mblnHistoryLoggingIsOn = True       ' History logging is on by default
        mblnHistoryLoggingIsAllowed = True  ' History logging is allowed by default

        Exit Sub
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub


    ' Returns the event type defined for the given event ID:
    Public Function GetEventTypeFromEventID(venmHistoryEventID As genmHistoryEventID) As genmHistoryEventType
        ' Returns 0 when the ID has no definition.
        On Error GoTo ErrorHandler

        Dim enmReturnValue As genmHistoryEventType
        Dim objEventDef As CHistoryLogger_EventDef

        enmReturnValue = 0
        ' Definitions are keyed by the string form of the event ID, and LogHistory uses the same
        ' key.
        objEventDef = mobjHistoryEventDefs.ItemByKey(CStr(venmHistoryEventID))
        If objEventDef IsNot Nothing Then
            enmReturnValue = objEventDef.EventType
        Else
            enmReturnValue = 0
        End If

        On Error Resume Next
        GetEventTypeFromEventID = enmReturnValue

        Exit Function
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Adds one History row for the event. It writes nothing and reports nothing when no path is
    ''' set or logging is off or not allowed.
    ''' </summary>
    Public Sub LogHistory(ByVal venmHistoryEventID As genmHistoryEventID,
        Optional strDescriptionParam1 As String = "",
        Optional strDescriptionParam2 As String = "",
        Optional strDescriptionParam3 As String = "",
        Optional strDetail1Param1 As String = "",
        Optional strDetail1Param2 As String = "",
        Optional strDetail1Param3 As String = "",
        Optional strDetail2Param1 As String = "",
        Optional strDetail2Param2 As String = "",
        Optional strDetail2Param3 As String = "",
        Optional blnVerifyFile As Boolean = False,
        Optional strAlternatePath As String = "",
        Optional blnLegacyItem As Boolean = False,
        Optional strLegacyTimestamp As String = "",
        Optional intLegacySessionHistoryID As Integer = 0)

        Dim objDBEngine As New DAO.DBEngine
        Dim objDB As DAO.Database = Nothing
        Dim rsHistory As DAO.Recordset = Nothing

        On Error GoTo ErrorHandler

        Dim objEventDef As CHistoryLogger_EventDef
        Dim strEventDesc As String
        Dim strDetail1Desc As String
        Dim strDetail2Desc As String

        ' The path is empty until StartSessionHistoryRecord succeeds or HistoryLogPath is set.
        If mstrHistoryLogPath = "" Then GoTo CleanUp
        If mblnHistoryLoggingIsOn = False Or mblnHistoryLoggingIsAllowed = False Then GoTo CleanUp


        ' An ID with no definition leaves objEventDef as Nothing. The next line then raises,
        ' ErrorHandler jumps to CleanUp, and no row is written.
        objEventDef = mobjHistoryEventDefs.ItemByKey(CStr(venmHistoryEventID))

        ' Do string substitutions as necessary on the EventDescription and Detail1Description.
        ' Replace %1 with strDescriptionParam1
        ' Replace %2 with strDescriptionParam2
        strEventDesc = objEventDef.EventDescription
        ' The placeholders are replaced in order. A parameter value that itself contains %2 or %3
        ' is replaced again by the later calls.
        strEventDesc = Replace(strEventDesc, "%1", strDescriptionParam1)
        strEventDesc = Replace(strEventDesc, "%2", strDescriptionParam2)
        strEventDesc = Replace(strEventDesc, "%3", strDescriptionParam3)

        ' Replace %1 with strDetail1Param1
        ' Replace %2 with strDetail1Param2
        strDetail1Desc = objEventDef.Detail1Description
        strDetail1Desc = Replace(strDetail1Desc, "%1", strDetail1Param1)
        strDetail1Desc = Replace(strDetail1Desc, "%2", strDetail1Param2)
        strDetail1Desc = Replace(strDetail1Desc, "%3", strDetail1Param3)

        ' Replace %1 with strDetail2Param1
        ' Replace %2 with strDetail2Param2
        strDetail2Desc = objEventDef.Detail2Description
        strDetail2Desc = Replace(strDetail2Desc, "%1", strDetail2Param1)
        strDetail2Desc = Replace(strDetail2Desc, "%2", strDetail2Param2)
        strDetail2Desc = Replace(strDetail2Desc, "%3", strDetail2Param3)

        objDB = objDBEngine.OpenDatabase(mstrHistoryLogPath)
        rsHistory = objDB.OpenRecordset("History", RecordsetTypeEnum.dbOpenTable)
        With rsHistory
            .AddNew()
            ' From here, a failing field assignment is logged and skipped. The row is still saved
            ' with the fields that succeeded.
            On Error GoTo FieldErrorHandler
            'this needs to go before the rest of the fields get filled
            '     to prevent runtime errors 3200 and 3201 (field cannot contain a Null value)
            ' Use the legacy values for SessionHistoryID and Timestamp when logging a legacy item
            If blnLegacyItem = False Then
                ' This is 0 when no session was started. PurgeHistory treats rows with 0 as events
                ' outside any session.
                .Fields("SessionHistoryID").Value = mintSessionHistoryID
            Else
                .Fields("SessionHistoryID").Value = intLegacySessionHistoryID
            End If

            .Fields("EventType").Value = objEventDef.EventType

            If Not blnLegacyItem Then
                .Fields("Timestamp").Value = Now()
            Else
                ' The legacy text is parsed with CDate under the current culture. If it cannot be
                ' parsed, Timestamp is skipped by FieldErrorHandler.
                .Fields("Timestamp").Value = CDate(strLegacyTimestamp)
            End If

            .Fields("EventID").Value = objEventDef.EventID
            .Fields("EventDescription").Value = strEventDesc
            .Fields("EventDetail1").Value = strDetail1Desc
            .Fields("EventDetail2").Value = strDetail2Desc
            .Update()
        End With

' The recordset is closed before its database. Errors during cleanup are ignored, so cleanup
' always reaches Exit Sub.
CleanUp:
        On Error Resume Next
        If rsHistory IsNot Nothing Then
            rsHistory.Close()
            rsHistory = Nothing
        End If
        If objDB IsNot Nothing Then
            objDB.Close()
            objDB = Nothing
        End If
        If objDBEngine IsNot Nothing Then objDBEngine = Nothing
        Exit Sub

FieldErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        ' Unlike the other methods, this handler jumps straight to cleanup instead of resuming.
        GoTo CleanUp
    End Sub

    ' Creates the SessionHistory record for the current session, with its
    '    Workstation, Domain, IPAddress, usernames and system details.
    ' Returns the SessionHistoryID from the SessionHistory table, to be
    '    passed into other methods (such as LogHistory) to connect all history
    '    with a given user session.
    Public Function StartSessionHistoryRecord(strHistoryLogPath As String,
            strApplication As String,
            strVersion As String,
            strSessionID As String,
            venmLicenseType As genmLicenseType,
            Optional ByVal strAppUsername As String = "") As Integer

        Dim objDBEngine As New DAO.DBEngine
        Dim objDB As DAO.Database = Nothing
        Dim rsSessionHistory As DAO.Recordset = Nothing
        Dim objEnvironment As CGeneric_Environment = Nothing
        Dim objW32Helper As CWin32Helper = Nothing

        On Error GoTo ErrorHandler

        ' The ID is reset first, so any early exit or failure returns 0 instead of the previous
        ' session's ID.
        mintSessionHistoryID = 0

        Dim strWorkstation As String
        Dim strDomain As String
        Dim strIPAddress As String
        Dim strWindowsUsername As String
        Dim strOSName As String
        Dim strOSVersion As String
        Dim strBrowserName As String
        Dim strBrowserVersion As String

        ' An empty path returns 0 and keeps any previously stored path.
        If strHistoryLogPath = "" Then GoTo CleanUp
        ' Stored for LogHistory, StopSessionHistoryRecord, UpdateSessionHistoryRecord and
        ' PurgeHistory.
        mstrHistoryLogPath = strHistoryLogPath

        objEnvironment = New CGeneric_Environment
        objW32Helper = New CWin32Helper

        With objEnvironment
            strWorkstation = .GetLocalComputerName
            strDomain = .GetDomainName
            ' Only the first local IP address is recorded.
            strIPAddress = objW32Helper.GetLocalIPAddress(0)
            strWindowsUsername = .GetWindowsUsername

            strOSName = .GetOSName
            strOSVersion = .GetOSVersion
            strBrowserName = .GetIEName
            strBrowserVersion = .GetIEVersion(False)
        End With

        objDB = objDBEngine.OpenDatabase(mstrHistoryLogPath)
        rsSessionHistory = objDB.OpenRecordset("SessionHistory", RecordsetTypeEnum.dbOpenTable)
        With rsSessionHistory
            .AddNew()
            'this needs to go before the rest of the fields get filled
            '     to prevent runtime errors 3200 and 3201 (field cannot contain a Null value)
            mintSessionHistoryID = CInt(.Fields("SessionHistoryID").Value)
            .Fields("SessionID").Value = strSessionID
            .Fields("LicenseType").Value = venmLicenseType
            .Fields("Workstation").Value = strWorkstation.ToUpper
            .Fields("Domain").Value = strDomain.ToUpper
            .Fields("IPAddress").Value = strIPAddress
            .Fields("AppUsername").Value = strAppUsername.ToLower
            .Fields("WindowsUsername").Value = strWindowsUsername.ToLower   '16 Aug 2007, use lowercase to match log_history usage
            .Fields("Application").Value = strApplication
            .Fields("Version").Value = strVersion

            .Fields("OSName").Value = strOSName
            .Fields("OSVersion").Value = strOSVersion
            .Fields("BrowserName").Value = strBrowserName
            .Fields("BrowserVersion").Value = strBrowserVersion

            ' The member and the saved row share one value, so SessionStartTime matches the
            ' database.
            mdatSessionStartTime = Now()
            .Fields("SessionStartTime").Value = mdatSessionStartTime
            .Update()
        End With

' ErrorHandler resumes at the next statement, so a failed step does not stop the remaining steps
' or this cleanup.
CleanUp:
        On Error Resume Next
        objEnvironment = Nothing
        If objW32Helper IsNot Nothing Then
            objW32Helper.Dispose()
            objW32Helper = Nothing
        End If
        If rsSessionHistory IsNot Nothing Then
            rsSessionHistory.Close()
            rsSessionHistory = Nothing
        End If
        If objDB IsNot Nothing Then
            objDB.Close()
            objDB = Nothing
        End If
        objDBEngine = Nothing

        StartSessionHistoryRecord = mintSessionHistoryID
        Exit Function

ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ' Updates the EndTime column in the Session table with
    '  the current system date and time.
    Public Sub StopSessionHistoryRecord()

        Dim objDBEngine As New DAO.DBEngine
        Dim objDB As DAO.Database
        Dim rsSessionHistory As DAO.Recordset

        On Error GoTo ErrorHandler

        ' Does nothing before a session path is known.
        If mstrHistoryLogPath = "" Then Exit Sub

        objDB = objDBEngine.OpenDatabase(mstrHistoryLogPath)
        ' The ID is an Integer, so it is concatenated without quotes.
        rsSessionHistory = objDB.OpenRecordset("SELECT * FROM SessionHistory WHERE SessionHistoryID = " & CStr(mintSessionHistoryID), RecordsetTypeEnum.dbOpenDynaset)
        If rsSessionHistory Is Nothing Then GoTo CleanUp

        With rsSessionHistory
            ' A dynaset's RecordCount counts only the rows visited so far, so MoveLast is needed
            ' before the count is reliable. MoveFirst then returns to the row to edit.
            If Not .EOF Then .MoveLast()
            If .RecordCount < 1 Then GoTo CleanUp
            If Not .BOF Then .MoveFirst()

            .Edit()

            .Fields("SessionEndTime").Value = Now()

            .Update()
        End With

CleanUp:
        On Error Resume Next
        If rsSessionHistory IsNot Nothing Then
            rsSessionHistory.Close()
            rsSessionHistory = Nothing
        End If
        If objDB IsNot Nothing Then
            objDB.Close()
            objDB = Nothing
        End If
        If objDBEngine IsNot Nothing Then objDBEngine = Nothing
        Exit Sub

ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub


    ' Purges all records from the History table older than intDaysToKeep (based
    '    on the TimeStamp value).  If you pass intDaysToKeep=0, then ALL records
    '    are deleted.
    ' Records that satisfy either of the following criteria are also deleted:
    '    SessionHistoryID is NOT 0, and does not exist in the sessions table, or
    '    SessionHistoryID is NOT EQUAL to the current SessionHistoryID.  In other
    '    words, never delete any records that are part of any current or former
    '    active session.
    Public Function PurgeHistory(Optional intDaysToKeep As Integer = 0,
                                 Optional blnShowPrompt As Boolean = True,
                                 Optional blnLogPurgeToHistoryActivity As Boolean = True) _
                                As Boolean

        Dim blnReturnValue As Boolean
        Dim objDBEngine As New DAO.DBEngine
        Dim objDB As DAO.Database = Nothing
        Dim blnPurgeAllRecords As Boolean
        Dim strPurgeTimestamp As String = Nothing   ' date string to ID the dates to purge

        On Error GoTo ErrorHandler

        blnReturnValue = False


        ' Zero or a negative value purges everything not protected by the session rules.
        If intDaysToKeep < 1 Then
            blnPurgeAllRecords = True
        Else
            blnPurgeAllRecords = False
            ' The cutoff is a whole day. With intDaysToKeep = 30, rows dated before the day 30
            ' days ago are deleted and rows from that day on are kept. Time of day is ignored.
            strPurgeTimestamp = Format(DateAdd(DateInterval.Day, -intDaysToKeep, Now), "yyyy-MM-dd")
        End If

        If blnShowPrompt = True Then
            Dim strPromptBody As String
            If blnPurgeAllRecords = True Then
                strPromptBody = "Purged items cannot be recovered.  Are you sure " &
                    "you would like to purge all history events?"
            Else
                strPromptBody = "Purged items cannot be recovered.  Are you " &
                   "sure you would like to purge all history events older than " &
                   CStr(intDaysToKeep) &
                   " day" & IIf(intDaysToKeep <> 1, "s", "").ToString & "?"
            End If
            ' DefaultButton2 makes No the default, so pressing Enter does not purge. Any answer
            ' other than Yes returns False.
            If MsgBox(
                strPromptBody,
                 MsgBoxStyle.Critical Or
                  MsgBoxStyle.YesNo Or
                  MsgBoxStyle.Question Or
                  MsgBoxStyle.DefaultButton2,
                  "Purge History"
                 ) <> MsgBoxResult.Yes Then
                GoTo CleanUp
            End If
        End If  '  blnShowPrompt = True

        ' This is checked after the prompt. With no path, the user is still asked and False is
        ' returned.
        If mstrHistoryLogPath = "" Then GoTo CleanUp

        objDB = objDBEngine.OpenDatabase(mstrHistoryLogPath)
        With objDB
            Dim strSQL As String = Nothing

            ' History is purged before SessionHistory because the History deletes select through
            ' SessionHistory. Deleting sessions first would leave their events unmatched and kept.
            If blnPurgeAllRecords = True Then    ' DELETE ALL HISTORY EVENTS
                ' 1-Purge all History events from expired, historical sessions
                strSQL =
                "DELETE " &
                "FROM History " &
                "WHERE History.SessionHistoryID IN " &
                    "(SELECT SessionHistory.SessionHistoryID " &
                    "FROM SessionHistory " &
                    "WHERE SessionHistory.SessionHistoryID NOT IN " &
                        "(SELECT Sessions.SessionHistoryID " &
                        "FROM Sessions " &
                        "WHERE SessionHistoryID<>0)" &
                    ") " &
                    "AND History.SessionHistoryID<>" &
                    CStr(mintSessionHistoryID)
                .Execute(strSQL)


                ' 2-Purge all History events that do not have a SessionHistoryID
                '   populated.
                '   All Valid User logins should link to a SessionHistoryID,
                '   Invalid Login attempts should NOT have a SessionHistoryID populated.
                strSQL =
                "DELETE " &
                "FROM History " &
                "WHERE History.SessionHistoryID=0"
                .Execute(strSQL)

                ' 3-Purge history sessions from the SessionHistory table.  Leave
                '    only the current session.  Uses a WHERE NOT IN() clause.
                strSQL =
                "DELETE " &
                "FROM SessionHistory " &
                "WHERE SessionHistory.SessionHistoryID NOT IN " &
                    "(SELECT SessionHistoryID " &
                    "FROM Sessions " &
                    "WHERE SessionHistoryID <> 0) " &
                "AND SessionHistoryID <> " &
                CStr(mintSessionHistoryID)
                .Execute(strSQL)

                If blnLogPurgeToHistoryActivity = True Then
                    ' Logged after the deletes so the purge event itself survives, under the
                    ' current session.
                    LogHistory(genmHistoryEventID.hevtEnterpriseHistoryPurged)
                End If
            Else ' blnPurgeAllRecords = False
                ' DELETE ALL HISTORY EVENTS PRIOR TO INTDAYSTOKEEP
                ' 1-Purge all History events that do not have a SessionHistoryID
                '   populated AND whose TimeStamp is older than the Purge date
                '   All Valid User logins should link to a SessionHistoryID,
                '   Invalid Login attempts should NOT have a SessionHistoryID populated.
                strSQL =
                "DELETE " &
                "FROM History " &
                "WHERE History.SessionHistoryID = 0 " &
                "AND (format(History.Timestamp, 'YYYYMMDD') < '" & Format(CDate(strPurgeTimestamp), "yyyMMdd") & "')"
                .Execute(strSQL)

                ' 2-Purge all History events from expired, historical sessions
                '   whose TimeStamp is older than the Purge date, except
                '   for the current session.
                strSQL =
                    "DELETE " &
                    "FROM History " &
                    "WHERE " &
                    "(History.SessionHistoryID IN " &
                    "(SELECT SessionHistory.SessionHistoryID " &
                    "FROM SessionHistory " &
                    "WHERE (SessionHistory.SessionHistoryID NOT IN " &
                    "(SELECT Sessions.SessionHistoryID " &
                    "FROM Sessions " &
                    "WHERE SessionHistoryID <> 0)" &
                    "))) " &
                    "AND (History.SessionHistoryID <> " &
                    CStr(mintSessionHistoryID) & ") " &
                    "AND (format(History.Timestamp, 'YYYYMMDD') < '" & Format(CDate(strPurgeTimestamp), "yyyyMMdd") & "')"
                .Execute(strSQL)

                ' 3-Purge history sessions from the SessionHistory table, except
                '   for the current session.
                ' Purge all expired, historical sessions that do not have any
                '   associated History Events and whose SessionStartTime is older
                '   than the Purge date
                strSQL =
                    "DELETE " &
                    "FROM SessionHistory " &
                    "WHERE " &
                    "(SessionHistory.SessionHistoryID NOT IN " &
                    "(SELECT History.SessionHistoryID " &
                    "FROM History)) " &
                    "AND (SessionHistory.SessionHistoryID <> " &
                    CStr(mintSessionHistoryID) & ") " &
                    "AND (format(SessionHistory.SessionStartTime, 'YYYYMMDD') < '" & Format(CDate(strPurgeTimestamp), "yyyyMMdd") & "')"
                .Execute(strSQL)

                If blnLogPurgeToHistoryActivity = True Then
                    ' The cutoff goes in as the first Detail1 parameter. The three description
                    ' parameters are left empty.
                    LogHistory(genmHistoryEventID.hevtEnterpriseHistoryPartiallyPurged, , , , Format(CDate(strPurgeTimestamp), "MM/dd/yy"))
                End If

            End If  ' blnPurgeAllRecords = True
        End With

        ' Because errors resume at the next statement, True means every step was attempted, not
        ' that each one succeeded.
        blnReturnValue = True

CleanUp:
        On Error Resume Next
        ' Cleanup and exit
        If objDB IsNot Nothing Then
            objDB.Close()
            objDB = Nothing
        End If
        If objDBEngine IsNot Nothing Then objDBEngine = Nothing

        PurgeHistory = blnReturnValue
        Exit Function

ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function


    ' Updates the AppUsername column in the SessionHistory record with the AppUsername.
    Public Sub UpdateSessionHistoryRecord(strAppUsername As String,
        Optional ByVal blnOverrideUseMsgLog As Boolean = False)

        Dim objDBEngine As New DAO.DBEngine
        Dim objDB As DAO.Database
        Dim rsSessionHistory As DAO.Recordset

        On Error GoTo ErrorHandler

        ' blnOverrideUseMsgLog skips only the on/off check. IsHistoryLoggingAllowed and an empty
        ' path are not checked here.
        If blnOverrideUseMsgLog = False Then
            If mblnHistoryLoggingIsOn = False Then Exit Sub
        End If


        objDB = objDBEngine.OpenDatabase(mstrHistoryLogPath)
        rsSessionHistory = objDB.OpenRecordset("SELECT * FROM SessionHistory WHERE SessionHistoryID = " & CStr(mintSessionHistoryID), RecordsetTypeEnum.dbOpenDynaset)
        If rsSessionHistory Is Nothing Then GoTo CleanUp

        With rsSessionHistory
            If Not .EOF Then .MoveLast()
            If .RecordCount < 1 Then GoTo CleanUp
            If Not .BOF Then .MoveFirst()

            .Edit()

            ' Lowercased, as in StartSessionHistoryRecord.
            .Fields("AppUsername").Value = strAppUsername.ToLower

            .Update()
        End With

CleanUp:
        On Error Resume Next
        If rsSessionHistory IsNot Nothing Then
            rsSessionHistory.Close()
            rsSessionHistory = Nothing
        End If
        If objDB IsNot Nothing Then
            objDB.Close()
            objDB = Nothing
        End If
        If objDBEngine IsNot Nothing Then objDBEngine = Nothing
        Exit Sub

ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Setting this without starting a session makes LogHistory write rows with SessionHistoryID 0.
    ''' </summary>
    Public Property HistoryLogPath As String
        Get
            HistoryLogPath = mstrHistoryLogPath
        End Get
        Set(ByVal value As String)
            mstrHistoryLogPath = value
        End Set
    End Property

    ''' <summary>
    ''' LogHistory and UpdateSessionHistoryRecord check this. StopSessionHistoryRecord and
    ''' PurgeHistory do not.
    ''' </summary>
    Public Property IsHistoryLoggingOn As Boolean
        Get
            IsHistoryLoggingOn = mblnHistoryLoggingIsOn
        End Get
        Set(ByVal value As Boolean)
            mblnHistoryLoggingIsOn = value
        End Set
    End Property

    ''' <summary>
    ''' Only LogHistory checks this.
    ''' </summary>
    Public Property IsHistoryLoggingAllowed As Boolean
        Get
            IsHistoryLoggingAllowed = mblnHistoryLoggingIsAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnHistoryLoggingIsAllowed = value
        End Set
    End Property


    ''' <summary>
    ''' This is 0 until StartSessionHistoryRecord saves a row, and again after a failed start.
    ''' </summary>
    Public ReadOnly Property SessionHistoryID As Integer
        Get
            Return mintSessionHistoryID
        End Get
    End Property

    Public ReadOnly Property SessionStartTime As Date
        Get
            Return mdatSessionStartTime
        End Get
    End Property
End Class
