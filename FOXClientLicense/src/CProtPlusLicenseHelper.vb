' Manages the product's license files through the pp_ licensing API and keeps the values it loads
' in member fields that the properties expose. Each file operation checks the library with
' pp_libtest, opens the FT_LIC_FILE_NAME file (or the RPA2_LIC_FILE_NAME file for the FoxBot
' values) with pp_lfopen, reads or sets variables, and closes its handles in ExitFunction.
' QueryLicenseFile fills the fields that CheckBackupLicFile_NoInternet, UpdateRemainingTrialDays
' and the backup logic later rely on. FTWin32Helper must be set before any file method runs.
' ErrHandler traces the error and resumes at the next statement, so each method returns whatever
' result it had reached.
Imports System.Reflection
Imports FOXDiag

Public Class CProtPlusLicenseHelper
    Implements IDisposable

#Region "Const Definitions"

    'These two are used when calling pp_libtest()
    Private Const mintVALIDATION_CODE As Integer = 2118022113
    ''' <summary>
    ''' The code and result constants are only ever used as a pair: every method that touches a
    ''' license file compares pp_libtest(mintVALIDATION_CODE) with this value and gives up before
    ''' opening anything when they differ.
    ''' </summary>
    Private Const mintVALIDATION_RESULT As Integer = 9781407

    ''' <summary>
    ''' Passed to every pp_lfopen call in this class, for both the main and the RPA2 license file,
    ''' so both files must open with the same value.
    ''' </summary>
    Private Const mstrLICENSE_FILE_PASSWORD As String = "integrity"

#End Region

    ''' <summary>
    ''' Optional tracer. Every trace call first checks for Nothing and IsTraceOn, so the class works
    ''' without one. Dispose writes its own exit trace before clearing this field.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag
    Public Event FTNotify(ByRef strMsg As String)
    ''' <summary>
    ''' btnResponse is ByRef so a handler can pass a result back to the code that raises the event;
    ''' the message and title are ByRef as well and can be rewritten by a handler.
    ''' </summary>
    Public Event FTQuery(ByRef strMsg As String, ByRef strMsgTitle As String, ByRef btnResponse As System.Windows.Forms.DialogResult, btnDefault As System.Windows.Forms.DialogResult)

    ''' <summary>
    ''' Source of license-server time. UpdateLicenseFile and UpdateLicFile_TrialLicense fall back to
    ''' pp_getdate when this is Nothing. UpdateLicFile_LastChecked instead writes nothing when it is
    ''' Nothing and server time was requested.
    ''' </summary>
    Private mobjLicenseActivation As CLicense
    ''' <summary>
    ''' Every path build, file check, copy, GUID generation and null strip goes through this helper,
    ''' so it must be assigned before any file method is called. If it is Nothing, the first such
    ''' call raises an error that ErrHandler traces and then resumes past.
    ''' </summary>
    Private mobjFTWin32Helper As FOXWin32.CWin32Helper

    'Key License properties
    Private mstrProductKey As String
    ''' <summary>
    ''' True when the file's gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED value is nonzero. Writers store 1
    ''' or 0 for it.
    ''' </summary>
    Private mblnProductKeyEnabled As Boolean
    ''' <summary>
    ''' Set by QueryLicenseFile from gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED; any nonzero value counts
    ''' as activated. CheckBackupLicFile_NoInternet treats False here as one sign of a
    ''' never-activated file.
    ''' </summary>
    Private mblnLicFileActivated As Boolean
    ''' <summary>
    ''' Domain and machine names as stored, with nulls stripped but not trimmed. Both are empty for
    ''' a file that was reset, which CheckBackupLicFile_NoInternet uses when deciding whether the
    ''' live file is unactivated.
    ''' </summary>
    Private mstrDomainName As String
    Private mstrMachineName As String

    'Some more License Properties
    Private mstrLicensePath As String
    ''' <summary>
    ''' True only when the stored license model text is exactly ENTERPRISE. UpdateLicenseFile writes
    ''' either ENTERPRISE or STANDALONE, and ResetLicenseProperties clears the value, which reads
    ''' back as False.
    ''' </summary>
    Private mblnEnterpriseLicMode As Boolean
    ''' <summary>
    ''' True only when the stored activation method is exactly MANUAL. An empty value after a reset,
    ''' or AUTO, gives False.
    ''' </summary>
    Private mblnManualActivation As Boolean
    ''' <summary>
    ''' Cached license-server time for UpdateLicFile_LastChecked. It is queried only while Year is
    ''' 0, so once filled, later server-time stamps from this instance reuse the same value.
    ''' </summary>
    Private mstructServerTime As ServerTimeInfo
    ''' <summary>
    ''' LastChecked text in yyyyMMddHHmmss form, 14 digits, as last read from the file or last
    ''' written by UpdateLicFile_LastChecked. UpdateRemainingTrialDays parses its first eight
    ''' characters.
    ''' </summary>
    Private mstrLastChecked As String
    ''' <summary>
    ''' Suite license count, read from gintVAR_LAN_LIMIT in the main license file.
    ''' CheckBackupLicFile_NoInternet treats 0 here as one sign of an unactivated file.
    ''' </summary>
    Private mintSuiteLicenseCount As Integer

    ''' <summary>
    ''' FTX count and site flag come from the main license file. The site flag is True for any
    ''' nonzero stored value.
    ''' </summary>
    Private mintFTXLicenseCount As Integer
    Private mblnFTXSiteLicense As Boolean

    ''' <summary>
    ''' FoxBot values are read from the RPA2 file only when its GUID matches the main file.
    ''' Otherwise QueryLicenseFile forces them to 0 and False, both in memory and in the RPA2 file.
    ''' </summary>
    Private mintFoxBotLicenseCount As Integer
    Private mblnFoxBotSiteLicense As Boolean

    ''' <summary>
    ''' Read from the variable gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE; a nonzero stored value sets this
    ''' flag to True.
    ''' </summary>
    Private mblnPreventOfflineUse As Boolean

    ''' <summary>
    ''' True unless the stored expiration type is N, compared without regard to case, so an empty or
    ''' unknown type also counts as trial.
    ''' </summary>
    Private mblnTrialLicense As Boolean
    ''' <summary>
    ''' Never negative when set by UpdateRemainingTrialDays, which clamps it at 0.
    ''' UpdateLicFile_TrialLicense and the property setter store the given value as is.
    ''' </summary>
    Private mintRemainingTrialDays As Integer
    ''' <summary>
    ''' Hard expiration date parts from gintVAR_EXP_DATE_HARD. Non-trial updates and
    ''' ResetLicenseProperties store 0/0/0. CheckBackupLicFile_NoInternet builds a yyyyMMdd120000
    ''' stamp from these parts.
    ''' </summary>
    Private mintHardExpDate_Month As Integer
    Private mintHardExpDate_Day As Integer
    Private mintHardExpDate_Year As Integer

    ''' <summary>
    ''' Last contact date parts. They default to 1/1/1900 in the constructor, and QueryLicenseFile
    ''' sets the same value when the read fails or returns 0/0/0, so callers never see a zero date
    ''' from this class.
    ''' </summary>
    Private mintLastContactDate_Month As Integer
    Private mintLastContactDate_Day As Integer
    Private mintLastContactDate_Year As Integer

    ''' <summary>
    ''' Read from the RPA2 file's gintVAR_UDEF_NUM_FEATURE_LICENSE_MODEL. It is 0 when that read
    ''' fails, when the GUIDs do not match, or before any query.
    ''' </summary>
    Private mintFeatureLicenseModel As Integer

    ''' <summary>
    ''' Guards Dispose so that the cleanup and its trace run at most once per instance.
    ''' </summary>
    Private mblnDisposedValue As Boolean

#Region " Destruction "

    ''' <summary>
    ''' Drops the references to the helper, the activation object and the tracer. Both the explicit
    ''' and the non-explicit disposal paths do the same work; blnDisposing only changes the trace
    ''' text.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(blnDisposing As Boolean)

        On Error GoTo ErrHandler

        With Me
            ' Later calls find the flag already set and do nothing, because the flag is set after
            ' this block on every path.
            If .mblnDisposedValue = False Then
                With Me
                    If Not .mobjDiag Is Nothing Then
                        If .mobjDiag.IsTraceOn = True Then
                            .mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())

                            If blnDisposing = True Then
                                .mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "blnDisposing = True -> Explicitly called programmatically")
                            Else
                                .mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                            End If

                        End If
                    End If
                End With

                ' Only references are released here. Neither object is disposed, so any cleanup
                ' they need has to happen elsewhere.
                mobjFTWin32Helper = Nothing
                mobjLicenseActivation = Nothing

                With Me

                    If Not .mobjDiag Is Nothing Then
                        If .mobjDiag.IsTraceOn = True Then
                            ' The exit trace must be written before mobjDiag is cleared on the
                            ' next line. In the other order the trace would be lost.
                            .mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod(), 0)
                        End If
                    End If

                    .mobjDiag = Nothing

                End With

            End If
        End With

        ' Set outside the If so that the guard holds even if an error was resumed past inside the
        ' block.
        Me.mblnDisposedValue = True

        ' From here on, errors are ignored, so reaching Exit Sub cannot fall into ErrHandler.
        On Error Resume Next

        Exit Sub

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        ' The error is passed to MyPrintErr whether or not tracing is on. Resume Next then
        ' continues with the statement after the one that failed, so the remaining references are
        ' still cleared.
        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Sub

#End Region


    ''' <summary>
    ''' Set this before calling other members to get enter, exit and error traces. Leaving it
    ''' Nothing disables tracing without affecting results.
    ''' </summary>
    Public Property Diag() As FOXDiag.CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(ByVal Value As FOXDiag.CDiag)
            mobjDiag = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by every file method. See mobjFTWin32Helper.
    ''' </summary>
    Public Property FTWin32Helper() As FOXWin32.CWin32Helper
        Get
            FTWin32Helper = mobjFTWin32Helper
        End Get
        Set(value As FOXWin32.CWin32Helper)
            mobjFTWin32Helper = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other read-only properties here, this returns what the last QueryLicenseFile call
    ''' loaded. It never reads the file itself.
    ''' </summary>
    Public ReadOnly Property PreventOfflineUse() As Boolean
        Get
            'module level variable
            PreventOfflineUse = mblnPreventOfflineUse
        End Get
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            'module level variable
            DomainName = mstrDomainName
        End Get
    End Property

    Public ReadOnly Property EnterpriseLicenseMode() As Boolean
        Get
            'module level variable
            EnterpriseLicenseMode = mblnEnterpriseLicMode
        End Get
    End Property

    ''' <summary>
    ''' The setter only changes memory. UpdateLicFile_LicenseModel writes the value to the RPA2
    ''' file, and the next QueryLicenseFile overwrites this field from the file.
    ''' </summary>
    Public Property FeatureLicenseModel() As Integer
        Get
            'module level variable
            FeatureLicenseModel = mintFeatureLicenseModel
        End Get
        Set(Value As Integer)
            mintFeatureLicenseModel = Value
        End Set
    End Property

    ''' <summary>
    ''' The hard expiration setters change only the in-memory parts that
    ''' CheckBackupLicFile_NoInternet uses for its stamp. They do not write the file.
    ''' </summary>
    Public Property HardExpDate_Day() As Integer
        Get
            'module level variable
            HardExpDate_Day = mintHardExpDate_Day
        End Get
        Set(Value As Integer)
            mintHardExpDate_Day = Value
        End Set
    End Property

    Public Property HardExpDate_Month() As Integer
        Get
            'module level variable
            HardExpDate_Month = mintHardExpDate_Month
        End Get
        Set(Value As Integer)
            mintHardExpDate_Month = Value
        End Set
    End Property

    Public Property HardExpDate_Year() As Integer
        Get
            'module level variable
            HardExpDate_Year = mintHardExpDate_Year
        End Get
        Set(Value As Integer)
            mintHardExpDate_Year = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes the value that UpdateRemainingTrialDays parses. It does not update the
    ''' LastChecked field in the file; UpdateLicFile_LastChecked does that.
    ''' </summary>
    Public Property LastChecked() As String
        Get
            'module level variable
            LastChecked = mstrLastChecked
        End Get
        Set(Value As String)
            mstrLastChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' Last contact parts can be set in memory here. UpdateLicFile_LastContactDate is the method
    ''' that stores them in the file.
    ''' </summary>
    Public Property LastContactDate_Day() As Integer
        Get
            'module level variable
            LastContactDate_Day = mintLastContactDate_Day
        End Get
        Set(Value As Integer)
            mintLastContactDate_Day = Value
        End Set
    End Property

    Public Property LastContactDate_Month() As Integer
        Get
            'module level variable
            LastContactDate_Month = mintLastContactDate_Month
        End Get
        Set(Value As Integer)
            mintLastContactDate_Month = Value
        End Set
    End Property

    Public Property LastContactDate_Year() As Integer
        Get
            'module level variable
            LastContactDate_Year = mintLastContactDate_Year
        End Get
        Set(Value As Integer)
            mintLastContactDate_Year = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, and a Nothing value is ignored, so once an activation object is set it can only
    ''' be released by Dispose. Without one, trial dates come from pp_getdate.
    ''' </summary>
    Public WriteOnly Property LicenseActivation() As CLicense
        Set(ByVal Value As CLicense)
            If Not Value Is Nothing Then
                mobjLicenseActivation = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only in memory. UpdateLicFile_LicenseCount or UpdateLicenseFile change the stored
    ''' count.
    ''' </summary>
    Public ReadOnly Property SuiteLicenseCount() As Integer
        Get
            'module level variable
            SuiteLicenseCount = mintSuiteLicenseCount
        End Get
    End Property

    ''' <summary>
    ''' The setter changes only memory. UpdateLicFile_FoxBotLicenseCount writes the count to the
    ''' RPA2 file.
    ''' </summary>
    Public Property FoxBotLicenseCount() As Integer
        Get
            'module level variable
            FoxBotLicenseCount = mintFoxBotLicenseCount
        End Get
        Set(value As Integer)
            mintFoxBotLicenseCount = value
        End Set
    End Property

    Public Property FoxBotSiteLicense() As Boolean
        Get
            'module level variable
            FoxBotSiteLicense = mblnFoxBotSiteLicense
        End Get
        Set(Value As Boolean)
            mblnFoxBotSiteLicense = Value
        End Set
    End Property

    Public ReadOnly Property FTXLicenseCount() As Integer
        Get
            'module level variable
            FTXLicenseCount = mintFTXLicenseCount
        End Get
    End Property

    Public ReadOnly Property FTXSiteLicense() As Boolean
        Get
            'module level variable
            FTXSiteLicense = mblnFTXSiteLicense
        End Get
    End Property

    ''' <summary>
    ''' Comes from the two stored path halves joined together. When both are empty it falls back to
    ''' the path passed to QueryLicenseFile. CheckBackupLicFile_NoInternet and RestoreLicFile use it
    ''' as the live license folder.
    ''' </summary>
    Public ReadOnly Property LicensePath() As String
        Get
            'module level variable
            LicensePath = mstrLicensePath
        End Get
    End Property

    Public ReadOnly Property LicFileActivated() As Boolean
        Get
            'module level variable
            LicFileActivated = mblnLicFileActivated
        End Get
    End Property

    Public ReadOnly Property MachineName() As String
        Get
            'module level variable
            MachineName = mstrMachineName
        End Get
    End Property

    Public ReadOnly Property ManualActivation() As Boolean
        Get
            'module level variable
            ManualActivation = mblnManualActivation
        End Get
    End Property

    Public ReadOnly Property ProductKey() As String
        Get
            'module level variable
            ProductKey = mstrProductKey
        End Get
    End Property

    Public ReadOnly Property ProductKeyEnabled() As Boolean
        Get
            'module level variable
            ProductKeyEnabled = mblnProductKeyEnabled
        End Get
    End Property

    ''' <summary>
    ''' Normally computed by UpdateRemainingTrialDays during QueryLicenseFile. A value set here is
    ''' replaced by the next query.
    ''' </summary>
    Public Property RemainingTrialDays() As Integer
        Get
            'module level variable
            RemainingTrialDays = mintRemainingTrialDays
        End Get
        Set(Value As Integer)
            mintRemainingTrialDays = Value
        End Set
    End Property

    Public ReadOnly Property TrialLicense() As Boolean
        Get
            'module level variable
            TrialLicense = mblnTrialLicense
        End Get
    End Property

#Region " Construction "

    ''' <summary>
    ''' The last contact date starts at 1/1/1900, the same default QueryLicenseFile applies, so a
    ''' date is valid even before any query.
    ''' </summary>
    Public Sub New()

        Try
            mintLastContactDate_Month = 1
            mintLastContactDate_Day = 1
            mintLastContactDate_Year = 1900
        Catch ex As Exception

        End Try


    End Sub

#End Region
    ''' <summary>
    ''' Runs the shared cleanup with blnDisposing True, then tells the garbage collector not to
    ''' finalize this instance.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose

        Me.Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Optionally stamps the live file's LastChecked field, then replaces the copy of that file
    ''' kept in the Windows system directory. strLiveLicensePath is a folder; the file name is
    ''' appended here.
    ''' </summary>
    Public Sub BackupLicFile(strLiveLicensePath As String, blnUpdateLastCheckedField As Boolean, blnUseDateTimeFromLicenseSvr As Boolean)

        'A Path to a File used to Backup
        Dim strBackupLicFilePath As String = String.Empty

        Dim strLicFilePath As String = String.Empty

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' The stamp goes to the source file before the copy, so the backup always carries the same
        ' LastChecked value as the file it was copied from.
        strLicFilePath = Me.mobjFTWin32Helper.FinishPath(strLiveLicensePath, FT_LIC_FILE_NAME)

        ' When blnUseDateTimeFromLicenseSvr is True the stamp needs mobjLicenseActivation or a
        ' cached server time. Otherwise UpdateLicFile_LastChecked writes nothing, and the backup
        ' keeps the old value.
        If blnUpdateLastCheckedField = True Then
            Me.UpdateLicFile_LastChecked(strLicFilePath, blnUseDateTimeFromLicenseSvr)
        End If

        'Now make a backup copy of the updated license file in the Windows system directory
        strBackupLicFilePath = Me.mobjFTWin32Helper.FinishPath(Environment.SystemDirectory, BACKUP_LICENSE_FILE_NAME)

        ' The existing backup is deleted before the copy, so the backup always comes from the file
        ' just prepared.
        If Me.mobjFTWin32Helper.FileExists(strBackupLicFilePath) = True Then
            Kill(strBackupLicFilePath)
        End If

        Me.mobjFTWin32Helper.CopyFile(strLicFilePath, strBackupLicFilePath, True)

        Exit Sub

' No trace or report is made here. Resume Next moves on to the next statement, so a failed delete
' still attempts the copy, and the caller gets no signal either way.
ErrHandler:

        Resume Next
    End Sub

    ''' <summary>
    ''' Reconciles the live license file with its system-directory backup using their LastChecked
    ''' values and the current clock, without contacting the server. It returns True only when the
    ''' backup was restored over the live file. QueryLicenseFile must have run first, because
    ''' mstrLicensePath, the activation fields and the hard expiration date come from it.
    ''' </summary>
    Public Function CheckBackupLicFile_NoInternet() As Boolean

        'A Path to a file that we will "poke" for test matches
        Dim strLicFilePath As String = String.Empty

        'A Path to a File used to Backup
        Dim strBackupLicFilePath As String = String.Empty

        Dim strDateTimeLastChecked As String = String.Empty
        Dim strDateTimeNow As String = String.Empty
        Dim strNewDateTimeLastChecked As String = String.Empty

        Dim intHH_LastChecked As Integer = 0
        Dim intHH_Now As Integer = 0

        Dim strFormattedNow As String = String.Empty

        Dim dblDateTimeNow As Double = 0
        Dim dblDateTimeLastChecked As Double = 0
        Dim dblDateTimeLastChecked_Bkup As Double = 0

        Dim strVirtualStorePath_FTSuite As String = String.Empty
        Dim strSourcePath As String = String.Empty

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' False is kept on every path except a restore, so callers can tell a restore happened
        ' from the return value alone.
        CheckBackupLicFile_NoInternet = False

        strLicFilePath = Me.mobjFTWin32Helper.FinishPath(Me.mstrLicensePath, FT_LIC_FILE_NAME)
        strBackupLicFilePath = Me.mobjFTWin32Helper.FinishPath(Environment.SystemDirectory, BACKUP_LICENSE_FILE_NAME)

        ' yyyyMMddHHmmss orders its fields from most to least significant, and 14 digits fit
        ' exactly in a Double, so a later time is always the larger number in the comparisons
        ' below.
        strFormattedNow = Format(DateAndTime.Now(), "yyyyMMddHHmmss")
        dblDateTimeNow = CDbl(strFormattedNow)

        ' If the LastChecked field is missing, empty or not numeric, GetLastCheckedValue returns
        ' 0. In that case the current time is always later, and a backup that holds any stamp
        ' counts as newer.
        dblDateTimeLastChecked = Me.GetLastCheckedValue(strLicFilePath)

        'The source path starts as the live license path
        strSourcePath = Me.mstrLicensePath

        ' All of these checks must hold: the file is in a restricted Windows folder and every
        ' loaded field looks like a never-activated trial file (no activation, no key, empty
        ' names, no counts). Only then is the virtual store searched for a copy to use as the
        ' backup source.
        If Me.mobjFTWin32Helper.IsInWindowsRestrictedFolder(strLicFilePath) = True AndAlso Me.mblnLicFileActivated = False AndAlso Me.mblnManualActivation = False AndAlso Me.mblnProductKeyEnabled = False AndAlso Me.mstrDomainName = "" AndAlso Me.mstrMachineName = "" AndAlso Me.mblnEnterpriseLicMode = False AndAlso Me.mintSuiteLicenseCount = 0 AndAlso Me.mintFTXLicenseCount = 0 AndAlso Me.mblnTrialLicense = True Then

            'Handle the scenario where an unactivated Temp Virgin file is located in the C:\Program Files (x86)\Foxtrot Suite folder.
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "The license file in C:\Program Files (x86)\Foxtrot Suite is a unactivated Temp virgin file", 0, 0, False, vbOpenedFileColorTrace)
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Bef -> the call to CheckVirtualStoreForelicenseFile >>>>>")
                End If
            End If

            ' The helper fills strVirtualStorePath_FTSuite ByRef. When it finds a copy, only the
            ' first-backup branch below uses that folder; later steps always use mstrLicensePath.
            If Me.mobjFTWin32Helper.CheckVirtualStoreForelicenseFile(strVirtualStorePath_FTSuite) = True Then
                strSourcePath = strVirtualStorePath_FTSuite
            End If

            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Aft -> the call to CheckVirtualStoreForelicenseFile <<<<<")
                End If
            End If

        End If

        ' With no backup yet, the method only creates one and exits. The source is stamped with
        ' the current time when now is later than its LastChecked. If the stored value is in the
        ' future, the source is copied unchanged.
        If Me.mobjFTWin32Helper.FileExists(strBackupLicFilePath) = False Then
            If dblDateTimeNow > dblDateTimeLastChecked Then
                Me.BackupLicFile(strSourcePath, True, False)
            Else
                Me.BackupLicFile(strSourcePath, False, False)
            End If
            GoTo ExitFunction
        End If

        'If we got here, the backup file exists
        dblDateTimeLastChecked_Bkup = Me.GetLastCheckedValue(strBackupLicFilePath)

        ' When the live file is newer, the backup is refreshed from it. When the backup is newer,
        ' it is copied over the live file. Equal values leave both files alone.
        If dblDateTimeLastChecked > dblDateTimeLastChecked_Bkup Then
            Me.BackupLicFile(Me.mstrLicensePath, False, False)
        ElseIf dblDateTimeLastChecked < dblDateTimeLastChecked_Bkup Then
            ' RestoreLicFile also re-runs QueryLicenseFile, so all member fields reflect the
            ' restored file. The live value is then read again so that the clock check below uses
            ' the restored stamp.
            CheckBackupLicFile_NoInternet = Me.RestoreLicFile(Me.mstrLicensePath)
            dblDateTimeLastChecked = Me.GetLastCheckedValue(strLicFilePath)

        End If

        ' A clock later than the stored stamp is normal use: the live file is stamped with now and
        ' backed up. Equal values change nothing.
        If dblDateTimeNow > dblDateTimeLastChecked Then
            Me.BackupLicFile(Me.mstrLicensePath, True, False)
        ElseIf dblDateTimeNow < dblDateTimeLastChecked Then

            ' Both values are 14-digit numbers, so CStr gives the digit strings back. Characters
            ' 1–8 are the date and 9–10 the hour.
            strDateTimeLastChecked = CStr(dblDateTimeLastChecked)
            strDateTimeNow = CStr(dblDateTimeNow)

            'If the Year, Month and Day match, just compare the hours
            If Mid(strDateTimeLastChecked, 1, 8) = Mid(strDateTimeNow, 1, 8) Then

                intHH_LastChecked = CInt(Mid(strDateTimeLastChecked, 9, 2))
                intHH_Now = CInt(Mid(strDateTimeNow, 9, 2))

                ' Hours are compared only when the day matches. For example, a stored hour of 09
                ' and a current hour of 13 give a difference of 4, which meets the threshold.
                If (intHH_Now - intHH_LastChecked) >= 4 Then
                    ' The month and day get leading zeros. For example, month 3 and day 7 become
                    ' 03 and 07, and 120000 puts the stamp at noon of the hard expiration day.
                    strNewDateTimeLastChecked = CStr(Me.mintHardExpDate_Year) & CStr(IIf(Me.mintHardExpDate_Month < 10, "0", "")) & CStr(Me.mintHardExpDate_Month) & CStr(IIf(Me.mintHardExpDate_Day < 10, "0", "")) & CStr(Me.mintHardExpDate_Day) & "120000"
                    Me.UpdateLicFile_LastChecked(strLicFilePath, False, strNewDateTimeLastChecked)
                    Me.BackupLicFile(Me.mstrLicensePath, False, False)
                End If
            ElseIf strDateTimeLastChecked > strDateTimeNow Then
                'The last checked date is later than the present date, so the system time was set back:
                '   reset the license count and stamp the last checked field with the hard expiration date
                strNewDateTimeLastChecked = CStr(Me.mintHardExpDate_Year) & CStr(IIf(Me.mintHardExpDate_Month < 10, "0", "")) & CStr(Me.mintHardExpDate_Month) & CStr(IIf(Me.mintHardExpDate_Day < 10, "0", "")) & CStr(Me.mintHardExpDate_Day) & "120000"
                ' When the stored stamp is later on a different day, the suite count is zeroed in
                ' the file first, then LastChecked is set to the hard expiration day and the
                ' backup is refreshed, so both files carry the reset.
                Me.UpdateLicFile_LicenseCount(strLicFilePath, 0)
                ' strLicFilePath is already a full file path, which is the form
                ' UpdateLicFile_LastChecked expects, unlike the folder-based Update methods.
                Me.UpdateLicFile_LastChecked(strLicFilePath, False, strNewDateTimeLastChecked)
                Me.BackupLicFile(Me.mstrLicensePath, False, False)

            End If
        End If

' Errors past this point are ignored, so the exit trace cannot re-enter ErrHandler.
ExitFunction:

        'Resume
        On Error Resume Next


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

' After tracing and reporting, Resume Next continues with the statement after the one that failed.
' The decisions that follow then work with whatever values were already computed.
ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Function

    ''' <summary>
    ''' Checks that the license file can be opened, read and written. It reads the company variable
    ''' and writes a fixed company string back, and returns True only when both succeed. intPPError
    ''' returns the last pp_ result, and the two unknown-error outputs are filled only by
    ''' ErrHandler.
    ''' </summary>
    Public Function CheckLicenseFile(strLicensePath As String, ByRef intPPError As Integer, ByRef intUnknownErrNumber As Integer, ByRef strUknownErrDescription As String) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero

        Dim strFullLicensePath As String = String.Empty

        Dim objDesc As System.Text.StringBuilder
        ' The builder's capacity and maximum capacity are both 50, so appending more than 50
        ' characters raises an error. Every string written through it must fit.
        objDesc = New Text.StringBuilder(50, 50)

        Dim strDescription As String = objDesc.ToString()

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' All outputs are reset first, so a caller never sees values left over from an earlier
        ' call.
        CheckLicenseFile = False
        intPPError = PPCR_SUCCESS
        intUnknownErrNumber = 0
        strUknownErrDescription = ""

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            ' intUnknownErrNumber was just set to 0, so at this point the mismatch code is always
            ' PPAPI_LIBRARY_MISMATCH.
            If intUnknownErrNumber <> 0 Then
                intPPError = PPAPI_LIBRARY_MISMATCH_UNKNOWN_ERR
            Else
                intPPError = PPAPI_LIBRARY_MISMATCH
            End If

            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_libtest FAILED -> intPPError = " & CStr(intPPError))
                End If
            End If

            GoTo ExitFunction
        End If

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_libtest SUCCEEDED")
            End If
        End If

        'Now, attempt to open the licese file and test the values - if an error - simply return false
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        'This represents an open, shareable, file and it will have to "free of licensing constraints
        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        ' If the open fails, the pp_ error code stays in intPPError for the caller and the result
        ' stays False.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_lfopen FAILED -> strFullLicensePath = '" & strFullLicensePath & "'")
                End If
            End If
        Else

            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_lfopen SUCCEEDED -> strFullLicensePath = '" & strFullLicensePath & "' -> Return False")
                End If
            End If

            ' The read also shows whether the variable is reachable. Its value appears only in the
            ' trace and is replaced below.
            intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_COMPANY, objDesc)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_COMPANY) FAILED! -> Return False")
                    End If
                End If
            Else

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_COMPANY) Succeeded -> Company = '" & objDesc.ToString & "'")
                    End If
                End If

                ' The builder is emptied so that the fixed string below is the whole value
                ' written.
                objDesc = objDesc.Remove(0, objDesc.Length)

                objDesc = objDesc.Append("ValreLix, Inc.")

                ' A successful write is the proof of write access. The file's previous company
                ' value is not restored afterwards.
                intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_COMPANY, objDesc)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_setvarchar(gintVAR_COMPANY) FAILED! -> Return False")
                        End If
                    End If
                Else

                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_setvarchar(gintVAR_COMPANY) Succeeded -> Company = '" & objDesc.ToString & "'")
                        End If
                    End If

                    ' True is reached only after open, read and write all succeed. Every failure
                    ' leaves the False set at the start.
                    CheckLicenseFile = True

                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Verified FULL Access to License File (" & strFullLicensePath & ") -> Return TRUE!")
                        End If
                    End If

                End If

            End If

        End If

ExitFunction:

        'Resume
        On Error Resume Next

        ' The handle is closed only if pp_lfopen returned one. It stays IntPtr.Zero when the
        ' library test or the open fails.
        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        If CheckLicenseFile = False Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "DENIED FULL Access to the License File -> Return False")
                End If
            End If
        End If

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        ' These ByRef outputs are how callers learn about runtime errors. A pp_ failure, by
        ' contrast, only shows in intPPError.
        intUnknownErrNumber = Err.Number
        strUknownErrDescription = Err.Description

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Function


    ''' <summary>
    ''' Opens the license file and loads every licensing field into the member variables, in a fixed
    ''' order. Any failed read of the main file stops the load and returns False, but the fields
    ''' read before it keep their new values. Reads from the RPA2 file only log failures. True is
    ''' returned only after the last contact date has been read.
    ''' </summary>
    Public Function QueryLicenseFile(ByRef strLicensePath As String, Optional ByVal strLicenseFileName As String = FT_LIC_FILE_NAME) As Boolean

        Dim intFTXSiteLicense As Integer
        Dim intPreventOfflineUse As Integer
        Dim intFoxBotSiteLicense As Integer
        Dim objOldCursor As System.Windows.Forms.Cursor = Nothing
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0
        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strDescription As String = String.Empty
        Dim intValue As Integer = 0
        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim ptrRPA2FileHandle As IntPtr = IntPtr.Zero
        Dim strRPA2FilePath As String = String.Empty
        Dim strOriginalPassedInLicensePath As String = String.Empty

        On Error GoTo ErrHandler

        ' The path as passed in is kept because the stored path halves may be empty, and then this
        ' value becomes mstrLicensePath.
        strOriginalPassedInLicensePath = strLicensePath

        ' The wait cursor stays up for the whole load and the previous cursor is put back in
        ' ExitFunction on every path.
        objOldCursor = System.Windows.Forms.Cursor.Current

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        QueryLicenseFile = False

        'Test the library
        If pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT Then

            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_libtest FAILED!")
                End If
            End If

        Else

            'Now, attempt to open the license file - it should already have been activated
            strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, strLicenseFileName)

            ' strLicenseFileName defaults to the main file name, but any other file in the same
            ' folder can be queried. The RPA2 file is still taken from the same folder later on.
            intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

            If intPPError <> PPCR_SUCCESS Then

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_lfopen FAILED! -> strFullLicensePath='" & strFullLicensePath & "'")
                    End If
                End If

            Else

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_lfopen Succeeded -> strFullLicensePath='" & strFullLicensePath & "'")
                    End If
                End If


                'Get the Activation Flag -- is the license file ACTIVATED or not?
                intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED, intValue)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED) FAILED! -> Abort")
                        End If
                    End If

                    ' Leaving here keeps the result False while handles are still closed and the
                    ' cursor restored in ExitFunction.
                    GoTo ExitFunction
                End If

                ' Zero means not activated and any other value means activated, so 1 and -1 both
                ' read as True.
                If intValue = 0 Then
                    mblnLicFileActivated = False
                Else
                    mblnLicFileActivated = True
                End If

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mblnLicFileActivated = " & CStr(mblnLicFileActivated))
                    End If
                End If

                'Get the activation Method - manual or auto?
                intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_ACTIVATION_METHOD, objDesc)
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_ACTIVATION_METHOD) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                strDescription = objDesc.ToString
                strDescription = mobjFTWin32Helper.StripNulls(strDescription)

                ' An exact, case-sensitive match on MANUAL is required. AUTO, an empty value after
                ' a reset, or any other text gives False.
                If (strDescription = "MANUAL") Then
                    mblnManualActivation = True
                Else
                    mblnManualActivation = False
                End If

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mblnManualActivation = " & CStr(mblnManualActivation))
                    End If
                End If

                'Get the Product Key if there is one -- a manually activated properties file may not have a product key
                intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_PRODUCT_KEY, objDesc)
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_PRODUCT_KEY) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                strDescription = objDesc.ToString
                ' The product key is trimmed after nulls are stripped. Domain and machine names
                ' below are only null-stripped.
                mstrProductKey = Trim(mobjFTWin32Helper.StripNulls(strDescription))

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrProductKey = " & mstrProductKey)
                    End If
                End If

                'Check if the product key is enabled
                intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED, intValue)

                ' A failure here aborts even though the product key was already loaded, so
                ' ProductKey can reflect this file while ProductKeyEnabled still holds an older
                ' value.
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                If intValue = 0 Then
                    mblnProductKeyEnabled = False
                Else
                    mblnProductKeyEnabled = True
                End If

                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mblnProductKeyEnabled = " & CStr(mblnProductKeyEnabled))
                    End If
                End If

                'Get the domain name - if there is one (there may not be)
                intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_DOMAIN_NAME, objDesc)
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_DOMAIN_NAME) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                strDescription = objDesc.ToString
                ' The names are stripped of nulls only; they may be empty, and
                ' CheckBackupLicFile_NoInternet depends on that.
                mstrDomainName = mobjFTWin32Helper.StripNulls(strDescription)
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrDomainName = " & mstrDomainName)
                    End If
                End If


                'Get the machine name - if there is one (there may not be)
                intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_MACHINE_NAME, objDesc)
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_MACHINE_NAME) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                strDescription = objDesc.ToString
                mstrMachineName = mobjFTWin32Helper.StripNulls(strDescription)
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrMachineName = " & mstrMachineName)
                    End If
                End If


                'Get the first half of the license path
                intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH1, objDesc)
                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_LICENSE_PATH1) FAILED! -> Abort")
                        End If
                    End If

                    GoTo ExitFunction
                Else

                    strDescription = objDesc.ToString

                    ' The first half is trimmed before the second is appended. UpdateLicenseFile
                    ' stores characters 1–50 and 51–100 of the share path, so a 73-character path
                    ' comes back from 50 plus 23 characters.
                    mstrLicensePath = Trim(mobjFTWin32Helper.StripNulls(strDescription))

                    'Get the second half of the license path
                    intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH2, objDesc)
                    If intPPError <> PPCR_SUCCESS Then
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_LICENSE_PATH2) FAILED! -> Abort")
                            End If
                        End If

                        GoTo ExitFunction
                    Else
                        strDescription = objDesc.ToString
                        mstrLicensePath = (mstrLicensePath & mobjFTWin32Helper.StripNulls(strDescription)).Trim()

                        ' An empty stored path, as left by ResetLicenseProperties, falls back to
                        ' the path that was passed in, so mstrLicensePath is never left empty
                        ' after a successful read.
                        If mstrLicensePath = "" Then mstrLicensePath = strOriginalPassedInLicensePath

                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrLicensePath = '" & mstrLicensePath & "'")
                            End If
                        End If

                        'Also, get whether the license is enterprise or standalone
                        intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_MODEL, objDesc)
                        If intPPError <> PPCR_SUCCESS Then
                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_LICENSE_MODEL) FAILED! -> Abort")
                                End If
                            End If

                            GoTo ExitFunction
                        Else
                            strDescription = objDesc.ToString
                            strDescription = mobjFTWin32Helper.StripNulls(strDescription)
                            ' Compared exactly after stripping nulls, so only ENTERPRISE turns
                            ' enterprise mode on.
                            If strDescription = "ENTERPRISE" Then
                                mblnEnterpriseLicMode = True
                            Else
                                mblnEnterpriseLicMode = False
                            End If

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mblnEnterpriseLicMode = " & CStr(mblnEnterpriseLicMode))
                                End If
                            End If

                        End If

                        'Also, get what the last time the license client started the application and thus checked the license file.
                        intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LASTCHECKED, objDesc)
                        If intPPError <> PPCR_SUCCESS Then
                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_LASTCHECKED) FAILED! -> Abort")
                                End If
                            End If

                            GoTo ExitFunction
                        End If

                        strDescription = objDesc.ToString
                        ' mstrLicensePath and the model are set before this read, so a failure
                        ' here still leaves them updated.
                        mstrLastChecked = mobjFTWin32Helper.StripNulls(strDescription)
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrLastChecked = " & mstrLastChecked)
                            End If
                        End If

                    End If

                    'Get license count
                    intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_LAN_LIMIT, mintSuiteLicenseCount)

                    ' The suite count is written straight into mintSuiteLicenseCount by the ByRef
                    ' call before this check, even when the read reports a failure.
                    If intPPError <> PPCR_SUCCESS Then
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_LAN_LIMIT) FAILED! -> Abort")
                            End If
                        End If

                        GoTo ExitFunction
                    End If

                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mintSuiteLicenseCount = " & CStr(mintSuiteLicenseCount))
                        End If
                    End If


                    ' The FTX count is read into the member directly, like the suite count.
                    intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_LIC_COUNT, mintFTXLicenseCount)

                    If intPPError <> PPCR_SUCCESS Then
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_UDEF_NUM_FTX_LIC_COUNT) FAILED! -> Abort")
                            End If
                        End If

                        GoTo ExitFunction
                    End If

                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mintFTXLicenseCount = " & CStr(mintFTXLicenseCount))
                        End If
                    End If


                    'Now for the site license flag
                    intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_SITE_LIC, intFTXSiteLicense)

                    If intPPError <> PPCR_SUCCESS Then
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_UDEF_NUM_FTX_SITE_LIC) FAILED! -> Abort")
                            End If
                        End If

                        GoTo ExitFunction
                    End If

                    ' Nonzero means site license. UpdateLicFile_FTXSiteLicense stores CInt(True),
                    ' which is -1 in Visual Basic, and that still reads as True here.
                    If intFTXSiteLicense = 0 Then
                        mblnFTXSiteLicense = False
                    Else
                        mblnFTXSiteLicense = True
                    End If

                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "intFTXSiteLicense = " & CStr(intFTXSiteLicense) & " -> mblnFTXSiteLicense = " & CStr(mblnFTXSiteLicense))
                        End If
                    End If

                    'Here, we set the RPA2 specific fields based on whether the FTSuite.lf file and the RPA2.lf file are both present and matched.
                    'It is kind of a way to act as a sanity check.
                    If Not Me.RPAGUIDMatchesFTSuiteGUID(strLicensePath) Then

                        'Here, we reset the RPA2 specific license values to zero b/c the pieces do not match
                        Me.UpdateLicFile_FoxBotLicenseCount(strLicensePath, 0)
                        ' UpdateLicFile_FoxBotLicenseCount first calls
                        ' SetMatchingGUIDsInRPAAndFTSuite, so this reset also links the two files,
                        ' and a later query can find them matched. The memory fields are cleared
                        ' even if the file writes fail.
                        Me.mintFoxBotLicenseCount = 0

                        Me.UpdateLicFile_FoxBotSiteLicense(strLicensePath, False)
                        Me.mblnFoxBotSiteLicense = False

                        ' Without a matching RPA2 file the feature model is always 0.
                        Me.mintFeatureLicenseModel = 0

                    Else

                        'Read the RPA2 license values
                        strRPA2FilePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, RPA2_LIC_FILE_NAME)

                        ' The RPA2 file is taken from strLicensePath, not from mstrLicensePath,
                        ' which was just loaded.
                        intPPError = pp_lfopen(strRPA2FilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrRPA2FileHandle)

                        ' A failed RPA2 open is only logged. The FoxBot fields keep their previous
                        ' values and the load of the main file goes on.
                        If intPPError <> PPCR_SUCCESS Then
                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "RPA2 -> pp_lfopen FAILED! -> strRPA2FilePath='" & strRPA2FilePath & "'")
                                End If
                            End If
                        Else

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "RPA2 -> pp_lfopen Succeeded -> strRPA2FilePath='" & strRPA2FilePath & "'")
                                End If
                            End If


                            'Get the RPA2 License Count
                            intPPError = pp_getvarnum(ptrRPA2FileHandle, gintVAR_LAN_LIMIT, mintFoxBotLicenseCount)

                            ' The count is written into the member by the ByRef call. A failure is
                            ' logged and does not abort the load.
                            If intPPError <> PPCR_SUCCESS Then
                                If Not Me.mobjDiag Is Nothing Then
                                    If Me.mobjDiag.IsTraceOn = True Then
                                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "RPA2 pp_getvarnum(gintVAR_LAN_LIMIT) FAILED!")
                                    End If
                                End If

                            End If

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mintFoxBotLicenseCount = " & CStr(mintFoxBotLicenseCount))
                                End If
                            End If

                            'Now get the RPA2 site license flag
                            intPPError = pp_getvarnum(ptrRPA2FileHandle, gintVAR_UDEF_NUM_RPA2_SITE_LIC, intFoxBotSiteLicense)

                            If intPPError <> PPCR_SUCCESS Then
                                If Not Me.mobjDiag Is Nothing Then
                                    If Me.mobjDiag.IsTraceOn = True Then
                                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "RPA2 pp_getvarnum(gintVAR_UDEF_NUM_RPA2_SITE_LIC) FAILED!")
                                    End If
                                End If

                            Else
                                ' The site flag changes only when the read succeeds; otherwise it
                                ' keeps its previous value.
                                If intFoxBotSiteLicense = 0 Then
                                    mblnFoxBotSiteLicense = False
                                Else
                                    mblnFoxBotSiteLicense = True
                                End If
                            End If

                            intPPError = pp_getvarnum(ptrRPA2FileHandle, gintVAR_UDEF_NUM_FEATURE_LICENSE_MODEL, mintFeatureLicenseModel)

                            'Backward compatibility -- if the RPA2 file doesn't carry this information, then default to zero.
                            If intPPError <> PPCR_SUCCESS Then

                                ' Files written before this variable existed fail the read, and 0
                                ' keeps the model defined.
                                mintFeatureLicenseModel = 0

                            End If

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "intFoxBotSiteLicense = " & CStr(intFoxBotSiteLicense) & " -> mblnFoxBotSiteLicense = " & CStr(mblnFoxBotSiteLicense))
                                End If
                            End If

                        End If
                    End If


                    'Get the flag that prevents offline use
                    intPPError = pp_getvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE, intPreventOfflineUse)

                    ' This is the only shown read whose failure aborts after the RPA2 step, so an
                    ' unreadable offline flag leaves the trial and date fields unloaded.
                    If intPPError <> PPCR_SUCCESS Then
                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarnum(gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE) FAILED! -> Abort")
                            End If
                        End If

                        GoTo ExitFunction
                    Else
                        ' The nonzero value stored under the allow-offline variable is what turns
                        ' the prevent flag on here.
                        If intPreventOfflineUse = 0 Then
                            mblnPreventOfflineUse = False
                        Else
                            mblnPreventOfflineUse = True
                        End If

                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "intPreventOfflineUse = " & CStr(intPreventOfflineUse) & " -> mblnPreventOfflineUse = " & CStr(mblnPreventOfflineUse))
                            End If
                        End If

                        'Get the variable that holds the expiration type
                        intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

                        If intPPError <> PPCR_SUCCESS Then
                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_EXPIRE_TYPE) FAILED! -> Abort")
                                End If
                            End If

                            GoTo ExitFunction
                        Else
                            strDescription = objDesc.ToString
                            strDescription = mobjFTWin32Helper.StripNulls(strDescription)
                            ' Case-insensitive: n or N means non-trial, and every other value,
                            ' including empty, means trial.
                            If UCase(strDescription) = "N" Then
                                mblnTrialLicense = False
                            Else    'Else for all others
                                mblnTrialLicense = True
                            End If

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "strValue = " & strDescription & " -> mblnTrialLicense = " & CStr(mblnTrialLicense))
                                End If
                            End If

                        End If

                        ' The three date parts are written straight into the hard expiration
                        ' fields. After a non-trial update they are 0/0/0.
                        intPPError = pp_getvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, mintHardExpDate_Month, mintHardExpDate_Day, mintHardExpDate_Year)

                        If intPPError <> PPCR_SUCCESS Then
                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvardate(gintVAR_EXP_DATE_HARD) FAILED! -> Abort")
                                End If
                            End If

                            GoTo ExitFunction
                        End If

                        If Not Me.mobjDiag Is Nothing Then
                            If Me.mobjDiag.IsTraceOn = True Then
                                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Hard Exp Date: M/D/Y = " & CStr(mintHardExpDate_Month) & "/" & CStr(mintHardExpDate_Day) & "/" & CStr(mintHardExpDate_Year))
                            End If
                        End If

                        'Here we get the number of days remaining on the trial period.
                        Call Me.UpdateRemainingTrialDays()

                        ' UpdateRemainingTrialDays has already run above, because it needs
                        ' mstrLastChecked and the hard expiration date, both loaded before that
                        ' call. The last contact parts are then read ByRef into the member fields.
                        intPPError = pp_getvardate(ptrFTSuiteFileHandle, gintVAR_UDEF_DATE_LAST_CONTACT, Me.mintLastContactDate_Month, Me.mintLastContactDate_Day, Me.mintLastContactDate_Year)

                        If intPPError <> PPCR_SUCCESS Then

                            ' The default is applied and the trace is written, but the function
                            ' still returns False, because True is set only in the Else branch
                            ' below.
                            Me.mintLastContactDate_Month = 1
                            Me.mintLastContactDate_Day = 1
                            Me.mintLastContactDate_Year = 1900

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvardate(gintVAR_UDEF_DATE_LAST_CONTACT) FAILED! -> intPPError(" & CStr(intPPError) & ") -> Set Last Contact Date to " & CStr(Me.mintLastContactDate_Month) & "/" & CStr(Me.mintLastContactDate_Day) & "/" & CStr(Me.mintLastContactDate_Year) & " -> Abort")
                                End If
                            End If

                        Else

                            If Not Me.mobjDiag Is Nothing Then
                                If Me.mobjDiag.IsTraceOn = True Then
                                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Last Contact Date: M/D/Y = " & CStr(Me.mintLastContactDate_Month) & "/" & CStr(Me.mintLastContactDate_Day) & "/" & CStr(Me.mintLastContactDate_Year))
                                End If
                            End If

                            'We'll run into this sometimes - if the date was not previously set - have the code set it if it's not already set up
                            If Me.mintLastContactDate_Month = 0 AndAlso Me.mintLastContactDate_Day = 0 AndAlso Me.mintLastContactDate_Year = 0 Then
                                ' A stored 0/0/0 means the date was never set. It is replaced with
                                ' the same 1/1/1900 default the constructor uses.
                                Me.mintLastContactDate_Month = 1
                                Me.mintLastContactDate_Day = 1
                                Me.mintLastContactDate_Year = 1900

                                If Not Me.mobjDiag Is Nothing Then
                                    If Me.mobjDiag.IsTraceOn = True Then
                                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Last Contact Date is INVALID (0/0/0) -> Set to -> M/D/Y = " & CStr(Me.mintLastContactDate_Month) & "/" & CStr(Me.mintLastContactDate_Day) & "/" & CStr(Me.mintLastContactDate_Year))
                                    End If
                                End If

                            End If

                            'All fields where gotten - so set the function result to true
                            QueryLicenseFile = True

                        End If

                    End If

                End If

            End If

        End If

ExitFunction:

        'Resume
        On Error Resume Next


        ' Both handles are closed independently, so a successful main open with a failed RPA2 open
        ' still releases the main handle.
        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        ' The RPA2 handle is opened only on the matching-GUID path. Otherwise it stays IntPtr.Zero
        ' and is skipped.
        If ptrRPA2FileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrRPA2FileHandle)
        End If

        ' The previous cursor is restored on every path, including an early abort.
        System.Windows.Forms.Cursor.Current = objOldCursor

        Exit Function

' Errors are traced and reported, then Resume Next continues the load, so a runtime error does not
' by itself force a False result.
ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Function

    ''' <summary>
    ''' Returns the LastChecked value of one license file as a Double, or 0 when the library test,
    ''' the open, the read or the number conversion fails. The argument must be the full file path,
    ''' not a folder.
    ''' </summary>
    Public Function GetLastCheckedValue(ByRef strFullLicensePath As String) As Double

        Dim objCursor As System.Windows.Forms.Cursor = Windows.Forms.Cursors.Default
        Dim intPPError As Integer = 0
        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strDescription As String = String.Empty
        Dim ptrLicenseFileHandle As IntPtr = IntPtr.Zero
        Dim strLic_LastChecked As String = String.Empty

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' 0 is the failure value, and CheckBackupLicFile_NoInternet depends on it: any real stamp
        ' compares larger.
        GetLastCheckedValue = 0
        ' The wait cursor is put back to the previous cursor in ExitFunction on every path.
        objCursor = System.Windows.Forms.Cursor.Current

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        'Test the library
        If pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT Then
            GoTo ExitFunction
        End If

        'This represents an open, shareable, file and it will have to "free of licensing constraints
        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrLicenseFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            GoTo ExitFunction
        End If

        'clear out the objDesc variable
        If objDesc.Length > 0 Then
            ' The builder is cleared before the read so the result holds only this file's value.
            objDesc = objDesc.Remove(0, objDesc.Length)
        End If

        'Get the last checked date/time
        intPPError = pp_getvarchar(ptrLicenseFileHandle, gintVAR_UDEF_CHAR_LASTCHECKED, objDesc)
        If intPPError <> PPCR_SUCCESS Then
            GoTo ExitFunction
        End If

        strDescription = objDesc.ToString

        strLic_LastChecked = mobjFTWin32Helper.StripNulls(strDescription)

        ' An empty field, as after ResetLicenseProperties, makes CDbl raise. ErrHandler resumes
        ' past this line, and the result stays 0.
        GetLastCheckedValue = CDbl(strLic_LastChecked)

' The handle is closed only if the open returned one.
ExitFunction:

        'Resume
        On Error Resume Next

        If ptrLicenseFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrLicenseFileHandle)
        End If

        ' This restores the cursor captured on entry.
        System.Windows.Forms.Cursor.Current = objCursor

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    Public Function ResetLicenseProperties(strLicensePath As String, ByRef intPPError As Integer) As Boolean

        'This method can be used to reset the values in the FTSuite LicenseFile to their Original Product Licensing
        '   values - this was made when the blnResetLicPropertiesNeeded CONSTANT was changed in the method that calls
        '   this one, along with it's partner changes. It was used one time and then all flags were reversed to restore
        '   normal real license operations as a given start of the app

        Dim objOldCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Default

        Dim intValue As Integer = 0

        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strDescription As String = String.Empty
        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty

        On Error GoTo ErrHandler

        ResetLicenseProperties = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        'Test the library
        If pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT Then

            ' On a library mismatch this method reports the fixed code 1000 rather than a pp_
            ' result.
            intPPError = 1000

            GoTo ExitFunction
        End If

        'Now, attempt to open the licese file and test the values - if an error - simply return false
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        'This represents an open, shareable, file and it will have to "free of licensing constraints
        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to open the Target License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Activation Method 'MANUAL' or 'AUTO' - CLEAR IT OUT!
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        ' Writing the just-emptied builder clears the activation method. The other text fields
        ' below are cleared the same way.
        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_ACTIVATION_METHOD, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the ACTIVATION METHOD ('MANUAL' or 'AUTO') in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction

        End If


        intValue = 0

        ' The activation flag is cleared next, so the file reads as not activated even if a later
        ' step fails.
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED, intValue)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the License File's ACTIVATED flag to FALSE with intPPError [" & intPPError.ToString & "].")
                End If
            End If
            GoTo ExitFunction

        End If

        'Make sure the Product Key is disabled in the license file so the license file cannot be used to grant a licensed user access to the system
        '   until the product key has been reenabled and the license file reactivated.
        intValue = 0

        'Product Key Enabled
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED, intValue)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Product Key's ENABLED flag to FALSE with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Domain Name - CLEAR IT OUT!
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_DOMAIN_NAME, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the DOMAIN NAME in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction

        End If

        'Machine Name - CLEAR IT OUT!
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_MACHINE_NAME, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the MACHINE NAME in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'The reset routine is run when a license is unactivated, so everything is reset as if this file is a virgin copy.
        'So, here, we just clear out the previous license path share info as we can just figure it out again.
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        ' Each step exits on the first failure. Fields already written stay changed in the file,
        ' and member fields are never touched here, so QueryLicenseFile must be called to see the
        ' result.
        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH1, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the LICENSE PATH SHARE_1 with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH2, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the LICENSE PATH SHARE_2 with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'License Model - CLEAR IT OUT!
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_MODEL, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the LICENSE MODEL ('ENTERPRISE' or 'STANDALONE') in the License File. with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Last Checked - CLEAR IT OUT!
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LASTCHECKED, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the LAST CHECKED field in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        ' TRIAL_LICENSE_EXP_TYPE is appended into the 50-character builder, so the constant must
        ' fit within that limit.
        objDesc = objDesc.Append(TRIAL_LICENSE_EXP_TYPE)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set License Expiration Type to a TRIAL License ('D' - Stands for 'DEMO') with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'Clear the hard expiration date
        intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, 0, 0, 0)

        ' The hard date is stored as 0/0/0, which QueryLicenseFile reads back as zero parts.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the Hard Expiration Date as it is NOT used for a NON-Trial License with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'Reset license count
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_LAN_LIMIT, 0)

        ' The suite, FTX and FTX-site values are zeroed in the main file, in that order.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Suite Licenses to ZERO with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_LIC_COUNT, 0)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of FTX Licenses to ZERO with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_SITE_LIC, 0)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to RESET the flag for Foxtrot X Site License to FALSE (0) with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' The FoxBot updates open the RPA2 file themselves and may link the GUIDs first. Their
        ' results are ignored, so a failure there does not stop the reset.
        Call Me.UpdateLicFile_FoxBotLicenseCount(strLicensePath, 0)
        Call Me.UpdateLicFile_FoxBotSiteLicense(strLicensePath, False)


        'Reset the prevent offline use flag
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE, 0)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to RESET the flag for Allowing Foxtrot Products to START when they are OFFLINE with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        ' pp_upddate is called with 1 after all fields are written and before success is reported;
        ' its return value is not checked.
        pp_upddate(ptrFTSuiteFileHandle, 1)

        ' True is reached only when every write above succeeded.
        ResetLicenseProperties = True

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then pp_lfclose(ptrFTSuiteFileHandle)

        System.Windows.Forms.Cursor.Current = objOldCursor

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:
        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Copies the system-directory backup over the live license file in strLiveLicensePath, then
    ''' reloads all member fields from the live file. It returns True once the copy step has run,
    ''' even if the reload fails.
    ''' </summary>
    Public Function RestoreLicFile(strLiveLicensePath As String) As Boolean

        'A Path to a file that we will "poke" for test matches
        Dim strLicFilePath As String = String.Empty

        'A Path to a File used to Backup
        Dim strBackupLicFilePath As String = String.Empty

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        RestoreLicFile = False

        ' The live folder and the fixed backup location are combined with their file names. The
        ' backup is always in Environment.SystemDirectory.
        strLicFilePath = Me.mobjFTWin32Helper.FinishPath(strLiveLicensePath, FT_LIC_FILE_NAME)
        strBackupLicFilePath = Me.mobjFTWin32Helper.FinishPath(Environment.SystemDirectory, BACKUP_LICENSE_FILE_NAME)


        'There is no backup file to restore from
        If Me.mobjFTWin32Helper.FileExists(strBackupLicFilePath) = False Then

            ' Without a backup the method returns False and leaves the live file as it is.
            GoTo ExitFunction

        End If

        'Now, copy the backup file over the live license file
        Me.mobjFTWin32Helper.CopyFile(strBackupLicFilePath, strLicFilePath, True)

        'Now, re-open that live License File and load its licensing variables into the member variables of this class
        Call Me.QueryLicenseFile(Me.mstrLicensePath)

        ' The reload runs on mstrLicensePath, not on strLiveLicensePath. Because that field is
        ' passed ByRef, QueryLicenseFile's parameter refers to the field itself, and the parameter
        ' changes when the stored path is loaded.
        RestoreLicFile = True

ExitFunction:

        'Resume
        On Error Resume Next

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Checks whether the RPA2 file belongs with the main license file. It returns True only when
    ''' both files open, both values read, both are non-empty after stripping nulls and trimming,
    ''' and they are equal. The main file's gintVAR_LFGUID is compared with the RPA2 file's
    ''' product-key variable, which SetMatchingGUIDsInRPAAndFTSuite fills.
    ''' </summary>
    Public Function RPAGUIDMatchesFTSuiteGUID(strPathToLicenseFile As String) As Boolean

        Dim intPPError As Integer = 0
        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strLicFilePath As String = String.Empty
        Dim strRPALicFilePath As String = String.Empty
        Dim ptrLicFileHandle As IntPtr = IntPtr.Zero
        Dim ptrRPALicFileHandle As IntPtr = IntPtr.Zero
        Dim strLicLFGUID As String = ""
        Dim strRPALicLFGUID As String = ""

        On Error GoTo ErrHandler

        RPAGUIDMatchesFTSuiteGUID = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If


        'Test the library
        If pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Open the License File
        strLicFilePath = Me.mobjFTWin32Helper.FinishPath(strPathToLicenseFile, FT_LIC_FILE_NAME)

        ' Both files must open before anything is compared. A missing RPA2 file gives False, which
        ' QueryLicenseFile answers by resetting the FoxBot values.
        intPPError = pp_lfopen(strLicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrLicFileHandle)
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Now, open the RPA2.lf file
        strRPALicFilePath = Me.mobjFTWin32Helper.FinishPath(strPathToLicenseFile, RPA2_LIC_FILE_NAME)

        intPPError = pp_lfopen(strRPALicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrRPALicFileHandle)
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the RPA2.lf License File and retrieve a File Handle to the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' The builder is cleared before each read so that neither value picks up text from the
        ' other.
        objDesc.Clear()

        intPPError = pp_getvarchar(ptrLicFileHandle, gintVAR_LFGUID, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Failed to get the FTSuite.lf LFGUID Error number -> " & intPPError.ToString)
                End If
            End If

            GoTo ExitFunction
        End If

        strLicLFGUID = Trim(mobjFTWin32Helper.StripNulls(objDesc.ToString))

        objDesc.Clear()


        ' In the RPA2 file the product-key variable holds the linked GUID, not a product key.
        intPPError = pp_getvarchar(ptrRPALicFileHandle, gintVAR_UDEF_CHAR_PRODUCT_KEY, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Failed to get the RPA2.lf LFGUID Error number -> " & intPPError.ToString)
                End If
            End If

            GoTo ExitFunction
        End If

        strRPALicLFGUID = Trim(mobjFTWin32Helper.StripNulls(objDesc.ToString))

        ' Empty values never match, so two files that have not been linked yet both give False
        ' even though their empty values are equal.
        If (Len(strLicLFGUID) > 0) AndAlso (Len(strRPALicLFGUID) > 0) AndAlso (strLicLFGUID = strRPALicLFGUID) Then
            RPAGUIDMatchesFTSuiteGUID = True
        End If

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrLicFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrLicFileHandle)
        End If

        If ptrRPALicFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrRPALicFileHandle)
        End If

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:
        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        Resume Next

    End Function

    ''' <summary>
    ''' Links the RPA2 file to the main license file. It reads the main file's GUID, generates and
    ''' stores a new one when it is empty, then writes that GUID into the RPA2 file's product-key
    ''' variable. Returns True only when every step succeeds. The FoxBot and license-model writers
    ''' call it first.
    ''' </summary>
    Public Function SetMatchingGUIDsInRPAAndFTSuite(strPathToLicenseFile As String) As Boolean

        Dim intPPError As Integer = 0
        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strLicFilePath As String = String.Empty
        Dim strRPALicFilePath As String = String.Empty
        Dim ptrLicFileHandle As IntPtr = IntPtr.Zero
        Dim ptrRPALicFileHandle As IntPtr = IntPtr.Zero
        Dim strLicLFGUID As String = String.Empty

        On Error GoTo ErrHandler

        SetMatchingGUIDsInRPAAndFTSuite = False


        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If


        'Test the library
        If pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Open the License File
        strLicFilePath = Me.mobjFTWin32Helper.FinishPath(strPathToLicenseFile, FT_LIC_FILE_NAME)

        ' Both files must already exist in strPathToLicenseFile. Neither one is created here.
        intPPError = pp_lfopen(strLicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrLicFileHandle)
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Now, open the RPA2.lf file
        strRPALicFilePath = Me.mobjFTWin32Helper.FinishPath(strPathToLicenseFile, RPA2_LIC_FILE_NAME)

        intPPError = pp_lfopen(strRPALicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrRPALicFileHandle)
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the RPA2.lf License File and retrieve a File Handle to the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        objDesc.Clear()

        intPPError = pp_getvarchar(ptrLicFileHandle, gintVAR_LFGUID, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Failed to get the FTSuite.lf LFGUID Error number -> " & intPPError.ToString)
                End If
            End If

            GoTo ExitFunction
        End If

        strLicLFGUID = Trim(mobjFTWin32Helper.StripNulls(objDesc.ToString))

        ' A GUID is generated only when the main file has none. An existing GUID is reused, so
        ' calling this again keeps the same link.
        If Len(strLicLFGUID) = 0 Then
            strLicLFGUID = Me.mobjFTWin32Helper.GenerateGUID()
            objDesc.Clear()
            ' Left(…, 50) keeps the value within the builder's 50-character maximum, which would
            ' otherwise raise an error.
            objDesc.Append(Left(strLicLFGUID, 50))

            ' The main file is updated before the RPA2 file, so a failure at the second write
            ' leaves the main GUID set and the RPA2 file unlinked.
            intPPError = pp_setvarchar(ptrLicFileHandle, gintVAR_LFGUID, objDesc)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Failed to update the FTSuite.lf file with the NEW LFGUID -> " & objDesc.ToString)
                    End If
                End If

                GoTo ExitFunction
            End If
        End If


        ' The GUID is written to the RPA2 file every time, even when it already matches.
        objDesc.Clear()
        objDesc.Append(Left(strLicLFGUID, 50))

        intPPError = pp_setvarchar(ptrRPALicFileHandle, gintVAR_UDEF_CHAR_PRODUCT_KEY, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Failed to update the RPA.lf file with the NEW LFGUID -> " & objDesc.ToString)
                End If
            End If

            GoTo ExitFunction
        End If


        ' True only after the RPA2 write succeeds. Callers go on to write RPA2 fields only in that
        ' case.
        SetMatchingGUIDsInRPAAndFTSuite = True


ExitFunction:

        'Resume
        On Error Resume Next


        If ptrLicFileHandle <> IntPtr.Zero Then pp_lfclose(ptrLicFileHandle)
        If ptrRPALicFileHandle <> IntPtr.Zero Then pp_lfclose(ptrRPALicFileHandle)

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:
        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        Resume Next

    End Function

    ''' <summary>
    ''' Writes a full activation result to the main license file in a fixed order: activation flag,
    ''' method, product key, enabled flag, names, path halves, model and a current LastChecked
    ''' stamp. Counts, flags and expiry follow only for non-manual activation, each under its own
    ''' update flag. intPPError returns the last pp_ result.
    ''' </summary>
    Public Function UpdateLicenseFile(strLicensePath As String, blnLicenseFileActivated As Boolean, blnManualActivation As Boolean, strProductKey As String, blnProductKeyEnabled As Boolean, strDomainName As String, strMachineName As String, strLicensePathShare As String, blnEnterpriseLicMode As Boolean, blnUpdateSuiteLicCount As Boolean, intSuiteLicCount As Integer, blnUpdateFoxBotLicCount As Boolean, intFoxBotLicCount As Integer, blnUpdateFoxBotSiteLicFlag As Boolean, blnFoxBotSiteLicense As Boolean, blnUpdateFTXLicCount As Boolean, intFTXLicCount As Integer, blnUpdateFTXSiteLicFlag As Boolean, blnFTXSiteLicense As Boolean, blnTrialLicense As Boolean, intTrialRemainigDays As Integer, ByRef intPPError As Integer, ByRef intUnknownErrNumber As Integer, ByRef strUknownErrDescription As String, blnUpdatePreventOfflineUseFlag As Boolean, blnPreventOfflineUse As Boolean, blnUpdateLicModelFlag As Boolean, intLicenseModel As Integer) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty

        'Date/time from the license server
        Dim structServerTime As New ServerTimeInfo

        Dim objOldCursor As System.Windows.Forms.Cursor = Windows.Forms.Cursors.Default

        Dim intDateMonth As Integer = 0
        Dim intDateDay As Integer = 0
        Dim intDateYear As Integer = 0

        Dim objDesc As System.Text.StringBuilder
        ' Every text value below is cut to 50 characters before it is appended, because the
        ' builder cannot grow past 50.
        objDesc = New Text.StringBuilder(50, 50)
        Dim strDescription As String = String.Empty

        Dim intValue As Integer = 0

        On Error GoTo ErrHandler

        UpdateLicenseFile = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            ' intUnknownErrNumber is not cleared in this method, so the value the caller passes in
            ' chooses between the two mismatch codes.
            If intUnknownErrNumber <> 0 Then
                intPPError = PPAPI_LIBRARY_MISMATCH_UNKNOWN_ERR
            Else
                intPPError = PPAPI_LIBRARY_MISMATCH
            End If

            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Test the Protection Plus Library with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File And retrieve a File Handle to the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        ' Booleans are stored as 1 or 0 here. The later flag writes use CInt, which stores -1 for
        ' True.
        If blnLicenseFileActivated = False Then
            intValue = 0
        Else
            intValue = 1
        End If


        'Set the activation Flag -- is the license file ACTIVATED?
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_LIC_FILE_ACTIVATED, intValue)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the License File's ACTIVATED Flag with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'store the activation Method - auto or manual
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        ' The method is stored as MANUAL or AUTO, and QueryLicenseFile tests for exactly MANUAL.
        objDesc = objDesc.Append(CStr(IIf(blnManualActivation, "MANUAL", "AUTO")))

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_ACTIVATION_METHOD, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the ACTIVATION METHOD ('MANUAL' or 'AUTO') in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'Store the Product Key
        strDescription = Left(strProductKey, 50)

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        objDesc = objDesc.Append(strDescription)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_PRODUCT_KEY, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the PRODUCT KEY in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        If blnProductKeyEnabled = False Then
            intValue = 0
        Else
            intValue = 1
        End If

        'Products Key Enabled
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED, intValue)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the Product Key's ENABLED flag with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' Names longer than 50 characters are cut, so the file may hold a prefix of the value the
        ' caller passed.
        strDescription = Left(strDomainName, 50)

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        objDesc.Append(strDescription)

        'Domain Name
        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_DOMAIN_NAME, objDesc)


        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the DOMAIN NAME in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        strDescription = Left(strMachineName, 50)

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        objDesc.Append(strDescription)        'Machine name

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_MACHINE_NAME, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the MACHINE NAME in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'The license path share is stored in two fields of 50 characters each
        strDescription = Left(strLicensePathShare, 50)
        ' Characters 1–50 go to the first path half. A path of 100 characters or fewer is stored
        ' whole; anything past character 100 is dropped.
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)
        objDesc.Append(strDescription)

        'Store the first half of the shared license path
        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH1, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the LICENSE PATH SHARE_1 with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Store the second half of the shared license path - empty when the path is 50 characters or less
        If Len(strLicensePathShare) > 50 Then
            ' For example, a 73-character share stores characters 51–73 here, and QueryLicenseFile
            ' joins the halves back together.
            strDescription = Mid(strLicensePathShare, 51, 50)
        Else
            strDescription = ""
        End If

        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        objDesc.Append(strDescription)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_PATH2, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the LICENSE PATH SHARE_2 with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Store whether the license is enterpise or single user
        If objDesc.Length > 0 Then objDesc = objDesc.Remove(0, objDesc.Length)

        ' The model is stored as ENTERPRISE or STANDALONE, and QueryLicenseFile tests for exactly
        ' ENTERPRISE.
        objDesc.Append(CStr(IIf(blnEnterpriseLicMode, "ENTERPRISE", "STANDALONE")))

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LICENSE_MODEL, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the LICENSE MODEL ('ENTERPRISE' or 'STANDALONE') in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        ' LastChecked is always stamped with the system clock here, not server time.
        ' CheckBackupLicFile_NoInternet later compares this stamp with the clock.
        If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

        'Store the last time the license was checked
        objDesc.Append(Format(DateAndTime.Now(), "yyyyMMddHHmmss"))

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LASTCHECKED, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to  Store the LICENSE last checked date in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        If blnUpdateLicModelFlag Then
            ' This writes the model to the RPA2 file, after linking GUIDs. Its result is ignored,
            ' and it runs even for manual activation.
            UpdateLicFile_LicenseModel(strLicensePath, intLicenseModel)
        End If


        ' Manual activation stops after the model, so counts, site flags, the offline flag and the
        ' expiry type stay as they are in the file.
        If blnManualActivation = False Then

            'Store the license counts and flags for an automatic activation
            If blnUpdateSuiteLicCount = True Then

                ' The suite count is written only when blnUpdateSuiteLicCount is set, so a caller
                ' can refresh other fields without touching the count.
                intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_LAN_LIMIT, intSuiteLicCount)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Foxtrot Suite Licenses for which the Product Key was just ACTIVATED with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If
            End If


            ' The FoxBot writers open the RPA2 file themselves and link the GUIDs first. Their
            ' results are ignored, so UpdateLicenseFile can return True even if the RPA2 file was
            ' not updated.
            If blnUpdateFoxBotLicCount = True Then
                Me.UpdateLicFile_FoxBotLicenseCount(strLicensePath, intFoxBotLicCount)
            End If

            If blnUpdateFoxBotSiteLicFlag = True Then
                Me.UpdateLicFile_FoxBotSiteLicense(strLicensePath, blnFoxBotSiteLicense)
            End If


            If blnUpdateFTXLicCount = True Then
                intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_LIC_COUNT, intFTXLicCount)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Foxtrot X Licenses for which the Product Key was just ACTIVATED with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If
            End If


            If blnUpdateFTXSiteLicFlag = True Then
                ' CInt(True) is -1 in Visual Basic, so this stores -1 or 0. QueryLicenseFile
                ' treats any nonzero value as set.
                intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_SITE_LIC, CInt(blnFTXSiteLicense))

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Foxtrot X Site License flag for which the Product Key was just ACTIVATED with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If
            End If


            'This block was added later to store the flag that prevents offline use
            If blnUpdatePreventOfflineUseFlag = True Then

                ' The offline flag is converted the same way, -1 or 0, and read back as nonzero or
                ' zero.
                intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE, CInt(blnPreventOfflineUse))

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'PreventOfflineUse' Flag for the Product Key that was just ACTIVATED with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If

            End If


            ' A non-trial license stores MANUAL_LICENSE_EXP_TYPE and a 0/0/0 hard date.
            ' QueryLicenseFile counts a file as non-trial only when the stored type is N.
            If blnTrialLicense = False Then

                If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

                objDesc.Append(MANUAL_LICENSE_EXP_TYPE)

                intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set License Expiration Type to NEVER expire ('N' - Stands for 'NONE' .. No Expiration Type) with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                'Clear the hard expiration date
                intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, 0, 0, 0)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the Hard Expiration Date as it is NOT used for a 'NON-Trial License' with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If


            Else    'blnTrialLicense = True

                'Trial license: set the expiration type and the hard expiration date

                If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

                ' For a trial, the type is written before the date, so a failure at the date step
                ' leaves a trial type with the old hard date.
                objDesc.Append(TRIAL_LICENSE_EXP_TYPE)

                intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set License Expiration Type to a TRIAL License ('D' - Stands for 'DEMO') with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                objOldCursor = System.Windows.Forms.Cursor.Current

                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                ' Without an activation object the date comes from pp_getdate. With one, server
                ' time is tried first and pp_getdate is the fallback when the query fails.
                If mobjLicenseActivation Is Nothing Then
                    Call pp_getdate(intDateMonth, intDateDay, intDateYear, 0)
                Else
                    ' Timeout is set to 10000 before the query.
                    mobjLicenseActivation.Timeout = 10000
                    If mobjLicenseActivation.QueryLicenseServerDateTime(structServerTime) = True Then
                        intDateMonth = structServerTime.Month
                        intDateDay = structServerTime.Day
                        intDateYear = structServerTime.Year
                    Else
                        Call pp_getdate(intDateMonth, intDateDay, intDateYear, 0)
                    End If
                End If

                System.Windows.Forms.Cursor.Current = objOldCursor

                'Here, we add the trial days to the current date to get the end of the trial period.
                Call pp_adddays(intDateMonth, intDateDay, intDateYear, intTrialRemainigDays)

                ' The end date is today's date, from the server or the local clock, plus
                ' intTrialRemainigDays after pp_adddays has adjusted the parts.
                intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, intDateMonth, intDateDay, intDateYear)

                If intPPError <> PPCR_SUCCESS Then
                    If Not Me.mobjDiag Is Nothing Then
                        If Me.mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'Hard Expiration Date' in the license file (which reflects the allowed Length for the Trial License), with intPPError [" & intPPError.ToString & "].")
                        End If
                    End If

                    GoTo ExitFunction
                End If

                ' pp_upddate is called with 1 only on the trial path, after the hard date is
                ' stored.
                Call pp_upddate(ptrFTSuiteFileHandle, 1)

            End If


        End If

        ' Reached on every path that did not jump to ExitFunction, including manual activation,
        ' which skips the count and expiry block.
        UpdateLicenseFile = True

ExitFunction:


        'Resume
        On Error Resume Next

        ' The handle is closed after all writes, including those made while the RPA2 helpers had
        ' the other file open.
        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        System.Windows.Forms.Cursor.Current = objOldCursor

        objOldCursor = Nothing

        objDesc = Nothing

        'Reset the server time
        structServerTime = Nothing

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        ' Runtime errors are passed back through these ByRef outputs, while pp_ failures show only
        ' in intPPError.
        intUnknownErrNumber = Err.Number
        strUknownErrDescription = Err.Description

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Function

    ''' <summary>
    ''' Rewrites only the activation method text of the main license file, as MANUAL or AUTO, and
    ''' returns True when the write succeeds.
    ''' </summary>
    Public Function UpdateLicFile_ActivationMethod(strLicensePath As String, blnManualActivation As Boolean) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_ActivationMethod = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'store the activation Method - auto or manual
        If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

        ' These are the same two values UpdateLicenseFile writes, so QueryLicenseFile reads both
        ' the same way.
        objDesc.Append(CStr(IIf(blnManualActivation, "MANUAL", "AUTO")))

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_ACTIVATION_METHOD, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the ACTIVATION METHOD ('MANUAL' or 'AUTO') in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        UpdateLicFile_ActivationMethod = True

ExitFunction:


        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        objDesc = Nothing


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:
        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Rewrites only the offline flag in the main license file and returns True when the write
    ''' succeeds.
    ''' </summary>
    Public Function UpdateLicFile_PreventOfflineUse(strLicensePath As String, blnPreventOfflineUse As Boolean) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If


        UpdateLicFile_PreventOfflineUse = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' CInt(True) is -1, so the stored value is -1 or 0. QueryLicenseFile treats any nonzero
        ' value as prevent offline use.
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_ALLOW_OFFLINE_USE, CInt(blnPreventOfflineUse))

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the Product Key's ENABLED flag, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        UpdateLicFile_PreventOfflineUse = True

ExitFunction:


        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    '''     Updates the "LastChecked" field in the license file with a date/time value.
    '''     The value is the passed date/time if given; otherwise the date/time from the license server
    '''     or the current system date/time.
    ''' </summary>
    ''' <param name="strFullLicensePath">
    '''     String: The Full Path and file name of the license file to be updated.
    ''' </param>
    ''' <param name="blnUseDateTimeFromLicenseSvr">
    '''     Boolean: use the date/time from the license server instead of the system date/time.
    ''' </param>
    ''' <param name="strLastCheckedDateTime">
    '''     String: an explicit date/time value (yyyyMMddHHmmss) to store.
    ''' </param>
    ''' <returns>True if the field was updated.</returns>
    ''' <remarks></remarks>
    Public Function UpdateLicFile_LastChecked(strFullLicensePath As String, blnUseDateTimeFromLicenseSvr As Boolean, Optional strLastCheckedDateTime As String = "") As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero

        Dim intPPError As Integer = 0
        Dim strLastChecked As String = String.Empty
        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        Dim strDescription As String = String.Empty

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_LastChecked = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        ' This method takes the full file path, not a folder, so it can stamp the live file, the
        ' backup or a virtual-store copy alike.
        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' Order of precedence: an explicit value, then server time, then the system clock. A
        ' non-empty strLastCheckedDateTime is stored as given, without being checked.
        If strLastCheckedDateTime <> "" Then
            strDescription = strLastCheckedDateTime
        Else
            If blnUseDateTimeFromLicenseSvr = True Then
                ' When server time is requested and there is no activation object, nothing is
                ' written and False is returned. There is no fallback to the system clock in that
                ' case.
                If mobjLicenseActivation Is Nothing Then GoTo ExitFunction
                ' The server is asked only while the cached time is empty, so later server-time
                ' stamps from this instance repeat the first value.
                If Me.mstructServerTime.Year = 0 Then
                    If mobjLicenseActivation.QueryLicenseServerDateTime(Me.mstructServerTime) = False Then
                        GoTo ExitFunction
                    End If
                End If
                With Me.mstructServerTime
                    ' Each part below 10 gets a leading zero. For example, hour 9 and minute 5
                    ' become 09 and 05, which keeps the 14-digit yyyyMMddHHmmss layout that the
                    ' Double comparisons depend on.
                    strDescription = CStr(.Year) & CStr(IIf(.Month < 10, "0", "")) & CStr(.Month) & CStr(IIf(.Day < 10, "0", "")) & CStr(.Day) & CStr(IIf(.Hour < 10, "0", "")) & CStr(.Hour) & CStr(IIf(.Minute < 10, "0", "")) & CStr(.Minute) & CStr(IIf(.Second < 10, "0", "")) & CStr(.Second)
                End With
            Else
                ' The system-clock stamp uses the same 14-digit layout as the server stamp.
                strDescription = Format(DateAndTime.Now(), "yyyyMMddHHmmss")
            End If
        End If
        'Store the last checked date/time
        If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)
        objDesc.Append(strDescription)

        intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_LASTCHECKED, objDesc)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'Last Checked' date to the current SYSTEM date/time, with intPPError [" & intPPError.ToString & "].")
                End If
            End If
            GoTo ExitFunction
        End If

        ' The member is updated only after the file write succeeds. It takes the value even when
        ' the stamped file is the backup or a virtual-store copy.
        Me.mstrLastChecked = strDescription

        UpdateLicFile_LastChecked = True

ExitFunction:


        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        objDesc = Nothing


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the three date parts unchanged to the main file's last contact variable.
    ''' QueryLicenseFile later turns a stored 0/0/0 into 1/1/1900.
    ''' </summary>
    Public Function UpdateLicFile_LastContactDate(strLicensePath As String, intLastContactDate_Month As Integer, intLastContactDate_Day As Integer, intLastContactDate_Year As Integer) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero

        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0


        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_LastContactDate = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        'Store the last contact date
        intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_UDEF_DATE_LAST_CONTACT, intLastContactDate_Month, intLastContactDate_Day, intLastContactDate_Year)

        ' The parts are not validated here; any failure comes from pp_setvardate and returns
        ' False.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Last Contact Date -> intPPError [" & intPPError.ToString & "].")
                End If
            End If
            GoTo ExitFunction
        End If

        UpdateLicFile_LastContactDate = True

ExitFunction:


        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    'gintVAR_LAN_LIMIT
    Public Function UpdateLicFile_LicenseCount(strLicensePath As String, intLicenseCount As Integer) As Boolean

        ' Writes intLicenseCount to gintVAR_LAN_LIMIT in the main license file.
        ' CheckBackupLicFile_NoInternet uses it with 0 when the stored stamp is later than the
        ' clock.
        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero

        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0


        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_LicenseCount = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If


        'Store the license count
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_LAN_LIMIT, intLicenseCount)

        ' Only the file changes. mintSuiteLicenseCount keeps its old value until the next
        ' QueryLicenseFile.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Licenses for which the Product Key was ACTIVATED, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        UpdateLicFile_LicenseCount = True

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the feature license model into the RPA2 file after linking its GUID to the main file.
    ''' If linking fails, the RPA2 file is not opened and False is returned.
    ''' </summary>
    Public Function UpdateLicFile_LicenseModel(strLicensePath As String, intLicModel As Integer) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        ' There is no library test here. SetMatchingGUIDsInRPAAndFTSuite does its own, and this
        ' method depends on it.
        UpdateLicFile_LicenseModel = False


        If Me.SetMatchingGUIDsInRPAAndFTSuite(strLicensePath) = True Then
            'Attempt to open the RPA2 license file - full path
            strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, RPA2_LIC_FILE_NAME)

            ' The handle variable's name refers to the main file, but here it holds the RPA2 file.
            intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

            If intPPError <> PPCR_SUCCESS Then
                GoTo ExitFunction
            End If

            ' Only the file changes. mintFeatureLicenseModel keeps its old value until the next
            ' QueryLicenseFile.
            intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FEATURE_LICENSE_MODEL, intLicModel)

            If intPPError <> PPCR_SUCCESS Then
                GoTo ExitFunction
            End If

            UpdateLicFile_LicenseModel = True

        End If


ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the FoxBot count to gintVAR_LAN_LIMIT in the RPA2 file. The same variable ID holds
    ''' the suite count in the main file, so the file the handle refers to decides which count
    ''' changes.
    ''' </summary>
    Public Function UpdateLicFile_FoxBotLicenseCount(strLicensePath As String, intFoxBotLicenseCount As Integer) As Boolean

        Dim strRPA2LicFilePath As String = String.Empty

        Dim ptrRPA2FileHandle As IntPtr = IntPtr.Zero
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        UpdateLicFile_FoxBotLicenseCount = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' Linking first means the GUIDs match afterwards, so the next QueryLicenseFile reads the
        ' count this method writes instead of resetting it.
        If Me.SetMatchingGUIDsInRPAAndFTSuite(strLicensePath) = True Then

            'Attempt to open the RPA2 license file - full path
            strRPA2LicFilePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, RPA2_LIC_FILE_NAME)

            intPPError = pp_lfopen(strRPA2LicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrRPA2FileHandle)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the RPA2.lf License File and retrieve a File Handle to the License File with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If


            'Store the FoxBot license count
            intPPError = pp_setvarnum(ptrRPA2FileHandle, gintVAR_LAN_LIMIT, intFoxBotLicenseCount)

            ' mintFoxBotLicenseCount is not changed here. QueryLicenseFile sets the member itself
            ' when it resets both.
            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Foxtrot X Licenses for which the Product Key was ACTIVATED, with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

            UpdateLicFile_FoxBotLicenseCount = True

        End If

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrRPA2FileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrRPA2FileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the FoxBot site flag to the RPA2 file, after linking the GUIDs the same way as the
    ''' count writer.
    ''' </summary>
    Public Function UpdateLicFile_FoxBotSiteLicense(strLicensePath As String, blnFoxBotSiteLicense As Boolean) As Boolean

        Dim strRPA2LicFilePath As String = String.Empty

        Dim ptrRPA2FileHandle As IntPtr = IntPtr.Zero
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        UpdateLicFile_FoxBotSiteLicense = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        If Me.SetMatchingGUIDsInRPAAndFTSuite(strLicensePath) = True Then

            'Attempt to open the RPA2 license file - full path
            strRPA2LicFilePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, RPA2_LIC_FILE_NAME)

            intPPError = pp_lfopen(strRPA2LicFilePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrRPA2FileHandle)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the RPA2.lf License File and retrieve a File Handle to the License File with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If


            'Store the FoxBot site license flag
            intPPError = pp_setvarnum(ptrRPA2FileHandle, gintVAR_UDEF_NUM_RPA2_SITE_LIC, CInt(blnFoxBotSiteLicense))

            ' CInt converts the flag to -1 or 0 before the write, and QueryLicenseFile reads any
            ' nonzero value as True.
            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'Foxbot Site License' flag property in the License File with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

            UpdateLicFile_FoxBotSiteLicense = True

        End If

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrRPA2FileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrRPA2FileHandle)
        End If

        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the FTX count to the main license file. The in-memory count changes only on the next
    ''' QueryLicenseFile.
    ''' </summary>
    Public Function UpdateLicFile_FTXLicenseCount(strLicensePath As String, intFTXLicenseCount As Integer) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        UpdateLicFile_FTXLicenseCount = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' The count is stored as given, without a range check.
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_LIC_COUNT, intFTXLicenseCount)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the Total Number of Foxtrot X Licenses for which the Product Key was ACTIVATED, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        UpdateLicFile_FTXLicenseCount = True

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the FTX site flag to the main license file as CInt of the Boolean.
    ''' </summary>
    Public Function UpdateLicFile_FTXSiteLicense(strLicensePath As String, blnFTXSiteLicense As Boolean) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        On Error GoTo ErrHandler

        UpdateLicFile_FTXSiteLicense = False

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' True is stored as -1, and QueryLicenseFile reads it back as True because it is nonzero.
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_FTX_SITE_LIC, CInt(blnFTXSiteLicense))

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'Foxtrot X Site License' flag property in the License File with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        UpdateLicFile_FTXSiteLicense = True

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Writes the product-key enabled flag to the main license file as 1 or 0.
    ''' </summary>
    Public Function UpdateLicFile_ProductKeyEnabled(strLicensePath As String, blnProductKeyEnabled As Boolean) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0
        Dim intEnabled As Integer = 0

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_ProductKeyEnabled = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' 1 and 0 are used here, the same encoding as UpdateLicenseFile, and different from the
        ' CInt-based flag writers.
        If blnProductKeyEnabled = False Then

            intEnabled = 0

        Else

            intEnabled = 1

        End If

        ' Only the file changes. mblnProductKeyEnabled changes on the next QueryLicenseFile.
        intPPError = pp_setvarnum(ptrFTSuiteFileHandle, gintVAR_UDEF_NUM_PRODUCT_KEY_ENABLED, intEnabled)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Store the Product Key's ENABLED flag, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        UpdateLicFile_ProductKeyEnabled = True

ExitFunction:


        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Switches the main license file between trial and non-trial. A trial stores the trial type
    ''' and a hard date intTrialRemainigDays after today. Non-trial stores the manual type and
    ''' clears the hard date. Same logic as UpdateLicenseFile's expiry block.
    ''' </summary>
    Public Function UpdateLicFile_TrialLicense(strLicensePath As String, blnTrialLicense As Boolean, intTrialRemainigDays As Integer) As Boolean

        Dim ptrFTSuiteFileHandle As IntPtr = IntPtr.Zero
        Dim strFullLicensePath As String = String.Empty
        Dim intPPError As Integer = 0

        Dim objOldCursor As System.Windows.Forms.Cursor = Windows.Forms.Cursors.Default

        Dim intDateMonth As Integer = 0
        Dim intDateDay As Integer = 0
        Dim intDateYear As Integer = 0

        'Date/time from the license server
        Dim structServerTime As New ServerTimeInfo


        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)
        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        UpdateLicFile_TrialLicense = False

        'Test the library
        If (pp_libtest(mintVALIDATION_CODE) <> mintVALIDATION_RESULT) Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Test the Protection Plus Library FAILED.")
                End If
            End If

            GoTo ExitFunction
        End If

        'Attempt to open the licese file Information File - full path
        strFullLicensePath = Me.mobjFTWin32Helper.FinishPath(strLicensePath, FT_LIC_FILE_NAME)

        intPPError = pp_lfopen(strFullLicensePath, PPFS_APPLICATION, PPFT_LICENSE_FILE, mstrLICENSE_FILE_PASSWORD, ptrFTSuiteFileHandle)

        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Open the License File and retrieve a File Handle to the License File, with intPPError [" & intPPError.ToString & "].")
                End If
            End If

            GoTo ExitFunction
        End If

        ' The non-trial path writes the type before clearing the date, so a failed clear leaves
        ' the new type with the old hard date.
        If blnTrialLicense = False Then

            'Trial flag - false
            If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

            objDesc.Append(MANUAL_LICENSE_EXP_TYPE)

            intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set License Expiration Type to NEVER expire ('N' - Stands for 'NONE' .. No Expiration Type), with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

            'Clear out the date field
            intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, 0, 0, 0)

            ' A 0/0/0 hard date is what QueryLicenseFile loads into the hard expiration fields
            ' afterwards.
            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to CLEAR the Hard Expiration Date as it is NOT used for a 'NON-Trial License', with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

        Else

            'Trial Flag - true
            If objDesc.Length > 0 Then objDesc.Remove(0, objDesc.Length)

            ' On the trial path the type is written first, the same order as in UpdateLicenseFile.
            objDesc.Append(TRIAL_LICENSE_EXP_TYPE)

            intPPError = pp_setvarchar(ptrFTSuiteFileHandle, gintVAR_EXPIRE_TYPE, objDesc)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set License Expiration Type to a TRIAL License ('D' - Stands for 'DEMO'), with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

            objOldCursor = System.Windows.Forms.Cursor.Current

            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            ' Without an activation object only pp_getdate is used, and mintRemainingTrialDays is
            ' left unchanged.
            If mobjLicenseActivation Is Nothing Then
                Call pp_getdate(intDateMonth, intDateDay, intDateYear, 0)
            Else
                ' The remaining-day member is set only when an activation object exists, before
                ' the server query runs.
                Me.mintRemainingTrialDays = intTrialRemainigDays
                mobjLicenseActivation.Timeout = 10000
                If mobjLicenseActivation.QueryLicenseServerDateTime(structServerTime) = True Then
                    intDateMonth = structServerTime.Month
                    intDateDay = structServerTime.Day
                    intDateYear = structServerTime.Year
                Else
                    Call pp_getdate(intDateMonth, intDateDay, intDateYear, 0)
                End If
            End If

            System.Windows.Forms.Cursor.Current = objOldCursor

            'Here, we add the trial days to the current date to get the end of the trial period.
            Call pp_adddays(intDateMonth, intDateDay, intDateYear, intTrialRemainigDays)

            'Ok, now set the new date limit
            intPPError = pp_setvardate(ptrFTSuiteFileHandle, gintVAR_EXP_DATE_HARD, intDateMonth, intDateDay, intDateYear)

            If intPPError <> PPCR_SUCCESS Then
                If Not Me.mobjDiag Is Nothing Then
                    If Me.mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "FAILED to Set the 'Hard Expiration Date' in the license file (which reflects the allowed Trial Length for the Trial License), with intPPError [" & intPPError.ToString & "].")
                    End If
                End If

                GoTo ExitFunction
            End If

            ' pp_upddate's result is stored in intPPError but not checked, so the method still
            ' returns True.
            intPPError = pp_upddate(ptrFTSuiteFileHandle, 1)

        End If

        ' Reached on both paths once the type and date writes succeed.
        UpdateLicFile_TrialLicense = True

ExitFunction:

        'Resume
        On Error Resume Next

        If ptrFTSuiteFileHandle <> IntPtr.Zero Then
            pp_lfclose(ptrFTSuiteFileHandle)
        End If

        objDesc = Nothing
        objOldCursor = Nothing

        structServerTime = Nothing


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

    ''' <summary>
    ''' Computes the days from the LastChecked date to the hard expiration date, never below 0, and
    ''' stores the result in mintRemainingTrialDays. QueryLicenseFile calls it after loading both
    ''' values; the time part of LastChecked is ignored.
    ''' </summary>
    Public Sub UpdateRemainingTrialDays()

        Dim strDD As String = String.Empty
        Dim strMM As String = String.Empty
        Dim strYYYY As String = String.Empty

        Dim intRemainingTrialDays As Integer = 0


        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        ' Characters 1–4, 5–6 and 7–8 of a yyyyMMddHHmmss stamp are the year, month and day. Mid
        ' returns an empty string when the text is too short.
        strYYYY = Mid(Me.mstrLastChecked, 1, 4)
        strMM = Mid(Me.mstrLastChecked, 5, 2)
        strDD = Mid(Me.mstrLastChecked, 7, 2)

        ' An empty or short LastChecked, as after ResetLicenseProperties, gives 0 days.
        ' Non-numeric text makes CInt raise, and Resume Next then leaves the value at 0.
        If (strYYYY = "") OrElse (strMM = "") OrElse (strDD = "") Then
            intRemainingTrialDays = 0
        Else
            'The remaining days are the days from the last checked date to the hard expiration date
            intRemainingTrialDays = CInt(DateDiff("d", DateSerial(CInt(strYYYY), CInt(strMM), CInt(strDD)), DateSerial(Me.mintHardExpDate_Year, Me.mintHardExpDate_Month, Me.mintHardExpDate_Day)))

        End If

        ' For example, a LastChecked 10 days before the hard date gives 10. A hard date 3 days
        ' earlier than LastChecked gives -3, which becomes 0 here.
        intRemainingTrialDays = Math.Max(intRemainingTrialDays, 0)

        'set the property for access via the property procedure
        Me.mintRemainingTrialDays = intRemainingTrialDays

        'Resume
        On Error Resume Next

        If Me.mobjDiag Is Nothing Then
            Exit Sub
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
        End If

        Exit Sub

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Sub

    ''' <summary>
    ''' Returns True only for a 14-character string that IsNumeric accepts, the length of the
    ''' yyyyMMddHHmmss layout. The value is not checked as a calendar date.
    ''' </summary>
    Public Function IsValidLastCheckedDate(strDateTime As String) As Boolean

        On Error GoTo ErrHandler

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        IsValidLastCheckedDate = False

        'Make sure the length is valid
        If Len(strDateTime) <> Len("yyyyMMddHHmmss") Then Exit Function

        'Make sure it is all numeric values
        If Not IsNumeric(strDateTime) Then Exit Function

        ' True is reached only when both early exits were skipped.
        IsValidLastCheckedDate = True

        'Resume
        On Error Resume Next


        If Me.mobjDiag Is Nothing Then
            Exit Function
        End If

        If Me.mobjDiag.IsTraceOn = True Then
            Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
        End If

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next

    End Function

    ''' <summary>
    ''' Returns True when the open license file's product key is empty after stripping nulls and
    ''' trimming. The caller must pass a handle from pp_lfopen and close it itself, because this
    ''' method neither opens nor closes one.
    ''' </summary>
    Public Function IsVirginFile(ptrFTSuiteFileHandle As IntPtr) As Boolean

        'Queries the license file (FTSuite.lf) to see if it is still a "virgin" file.
        'This means that even though it is a FULL lic file, it is still not activated

        Dim intPPError As Integer = -1
        Dim strProdKey As String = String.Empty
        Dim blnVirginFile As Boolean = False

        Dim objDesc As System.Text.StringBuilder
        objDesc = New Text.StringBuilder(50, 50)

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod())
            End If
        End If

        strProdKey = ""
        blnVirginFile = False

        On Error GoTo ErrHandler

        IsVirginFile = False

        'Get the product key from the FTSuite.lf file
        intPPError = pp_getvarchar(ptrFTSuiteFileHandle, gintVAR_UDEF_CHAR_PRODUCT_KEY, objDesc)

        ' A failed read returns False, so an unreadable file is never reported as virgin.
        If intPPError <> PPCR_SUCCESS Then
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "pp_getvarchar(gintVAR_UDEF_CHAR_PRODUCT_KEY) FAILED! -> Abort")
                End If
            End If

            GoTo ExitFunction
        End If

        strProdKey = objDesc.ToString
        ' Keys made only of spaces or null characters count as empty, because both are removed
        ' before the test.
        strProdKey = Trim(mobjFTWin32Helper.StripNulls(strProdKey))

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "mstrProductKey = " & mstrProductKey)
            End If
        End If

        ' Only the key is tested here. The activation flag and the counts are not consulted.
        If strProdKey = "" Then blnVirginFile = True

        IsVirginFile = blnVirginFile

' The handle belongs to the caller and is left open here.
ExitFunction:

        'Resume
        On Error Resume Next

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod())
            End If
        End If

        objDesc = Nothing

        Exit Function

ErrHandler:

        Dim intErrNo As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)
            End If
        End If

        MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNo, strErrDescription)

        Resume Next
    End Function

End Class
