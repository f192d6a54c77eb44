Option Strict On
Option Explicit On

Imports System.Reflection
Imports FOXDiag
Imports FOXEnum
Imports FOXWin32

''' <summary>
''' One host terminal emulator: its program, window classes, HLLAPI DLL, coordinate rules and the
''' hosts it reaches. Built in by CEmulatorDefs or read from an emulator definition file.
''' </summary>
Public Class CEmulatorDef
    Implements IDisposable

    ''' <summary>
    ''' How this definition's version and date compare with another's.
    ''' </summary>
    Public Enum RecencyComparison
        ''' <summary>
        ''' Undetermined also results when the other definition is Nothing, or when the versions and
        ''' dates are equal or cannot be read.
        ''' </summary>
        Undetermined = 0
        LessRecent = 1
        MoreRecent = 2
    End Enum

    ''' <summary>
    ''' Section names in the definition file. Host N lives in its own section, built as
    ''' "SupportedHost" plus N; the SupportedHosts section holds only Count.
    ''' </summary>
    Private Const mstrSECTION_HEADER As String = "Header"
    Private Const mstrSECTION_DEF As String = "EmulatorDef"
    Private Const mstrSECTION_HOSTS As String = "SupportedHosts"

    ''' <summary>
    ''' Owned by this definition: ReadEmulatorDefFromTextFile clears and refills it, and Dispose
    ''' clears it.
    ''' </summary>
    Private mobjSupportedHosts As New CSupportedHosts
    ''' <summary>
    ''' Reads the INI keys that ReadKey asks for, from the file named by FileName.
    ''' </summary>
    Private mobjIniHelper As New CWin32Helper

    Public Property Diag As CDiag
    Public Property Version As String = String.Empty
    Public Property ModifiedDate As String = String.Empty
    Public Property EmulatorName As String = String.Empty
    Public Property EmulatorType As genmEmulatorType
    Public Property VerifyExeFileName As Boolean
    Public Property ExeFileName As String = String.Empty
    Public Property AlternateExeFileName As String = String.Empty
    Public Property VerifyDisplayClassName As Boolean
    Public Property DisplayClassName As String = String.Empty
    Public Property DisplayClassNameMatchType As genmClassNameMatchType
    Public Property DisplayWndIsAChildWindow As Boolean
    Public Property VerifyContainerClassName As Boolean
    Public Property ContainerClassName As String = String.Empty
    Public Property ContainerClassNameMatchType As genmClassNameMatchType
    Public Property HllapiType As genmHllapiType
    Public Property HllapiFileName As String = String.Empty
    Public Property UseRelativeHllapiFilePath As Boolean
    Public Property HLLAPIFilePath As String = String.Empty
    Public Property PComm4Default As Boolean
    Public Property StartupFunction As Boolean
    Public Property ColumnHorizontalAlignment As genmColumnHorizontalAlignment
    Public Property RowVerticalAlignment As genmRowVerticalAlignment
    Public Property CoordinatesReturned As genmEmulCoordinates
    Public Property NumEmulDefsWithSameExeFileName As Integer
    Public Property NumEmulDefsWithSameAlternateExeFileName As Integer
    ''' <summary>
    ''' The file this definition was read from; empty for a built-in one.
    ''' </summary>
    Public Property FileName As String = String.Empty

    Public ReadOnly Property SupportedHosts As CSupportedHosts
        Get
            Return mobjSupportedHosts
        End Get
    End Property

    ''' <summary>
    ''' The position of this definition's enabled host whose search criteria match the enabled host
    ''' intOtherHostIndex of objOther, or 0 when none does.
    ''' </summary>
    Public Function ConflictsWith(ByVal objOther As CEmulatorDef, ByVal intOtherHostIndex As Integer) As Integer
        Dim objOtherHost As CSupportedHost

        ConflictsWith = 0
        If objOther Is Nothing Then Exit Function
        objOtherHost = objOther.SupportedHosts(intOtherHostIndex)
        ' Returns 0 at once when the other definition is Nothing, or when its host at that
        ' position is missing, disabled or has blank criteria. Two blank criteria would otherwise
        ' match each other after trimming.
        If objOtherHost Is Nothing OrElse Not objOtherHost.Enabled OrElse objOtherHost.SearchCriteria.Trim = "" Then Exit Function

        ' Positions start at 1, as in CSupportedHosts, and the first enabled match wins. Example:
        ' other criteria " TSO " against this definition's enabled host 3 with "tso" returns 3,
        ' because both sides are trimmed and case is ignored.
        For intHost As Integer = 1 To mobjSupportedHosts.Count
            With mobjSupportedHosts(intHost)
                If .Enabled AndAlso String.Equals(.SearchCriteria.Trim, objOtherHost.SearchCriteria.Trim, StringComparison.OrdinalIgnoreCase) Then
                    Return intHost
                End If
            End With
        Next intHost
    End Function

    ''' <summary>
    ''' Compares the versions first and, when they are equal or unreadable, the modified dates.
    ''' </summary>
    Public Function CompareRecency(ByVal objOther As CEmulatorDef) As RecencyComparison
        Dim objMyVersion As System.Version = Nothing
        Dim objOtherVersion As System.Version = Nothing
        Dim dtmMine As Date
        Dim dtmOther As Date

        If objOther Is Nothing Then Return RecencyComparison.Undetermined

        ' Versions decide only when both parse and differ. Example: "2.1" against "2.10" parses as
        ' minor 1 against minor 10, so this definition is LessRecent. Equal or unreadable versions
        ' fall through to the dates.
        If System.Version.TryParse(Version, objMyVersion) AndAlso System.Version.TryParse(objOther.Version, objOtherVersion) Then
            If objMyVersion < objOtherVersion Then Return RecencyComparison.LessRecent
            If objMyVersion > objOtherVersion Then Return RecencyComparison.MoreRecent
        End If

        ' If either date fails to parse, the result is Undetermined.
        If ParseDate(ModifiedDate, dtmMine) AndAlso ParseDate(objOther.ModifiedDate, dtmOther) Then
            If dtmMine < dtmOther Then Return RecencyComparison.LessRecent
            If dtmMine > dtmOther Then Return RecencyComparison.MoreRecent
        End If

        Return RecencyComparison.Undetermined
    End Function

    ''' <summary>
    ''' Fills this definition from an emulator definition file (INI: [Header] EmulatorDef=True,
    ''' Version, ModifiedDate; [EmulatorDef] one key per property; [SupportedHosts] Count and one
    ''' [SupportedHostN] section per host with HostName, HostType, SearchCriteria, Enabled).
    ''' Enum values may be written by name or number.
    ''' </summary>
    Public Function ReadEmulatorDefFromTextFile(ByVal strFileName As String) As Boolean
        Dim objTargetHelper As New CWinTargetHelper

        ' An error in any read jumps to ErrorHandler, which logs it and resumes at the next
        ' statement. One bad key therefore does not stop the remaining reads, and the function can
        ' still reach the line that returns True.
        On Error GoTo ErrorHandler

        ReadEmulatorDefFromTextFile = False
        ' A missing file returns False and leaves every property unchanged.
        If Not System.IO.File.Exists(strFileName) Then Exit Function

        ' FileName must be set before the first ReadKey, because ReadKey reads from the file
        ' FileName names.
        FileName = strFileName
        Version = ReadKey(mstrSECTION_HEADER, "Version", "")
        ModifiedDate = ReadKey(mstrSECTION_HEADER, "ModifiedDate", "")

        ' Without an EmulatorName key, the file name without its extension is used; for example,
        ' "MyEmul.ini" gives "MyEmul".
        EmulatorName = ReadKey(mstrSECTION_DEF, "EmulatorName", System.IO.Path.GetFileNameWithoutExtension(strFileName))
        ' The current EmulatorType is the fallback, so an absent or unreadable value keeps the
        ' type the definition already had.
        EmulatorType = ToEnum(ReadKey(mstrSECTION_DEF, "EmulatorType", ""), EmulatorType)

        VerifyExeFileName = ToBoolean(ReadKey(mstrSECTION_DEF, "VerifyExeFileName", ""), True)
        ' The exe names are read only when verification is on, which is the default. When it is
        ' off, ExeFileName and AlternateExeFileName keep their previous values.
        If VerifyExeFileName Then
            ExeFileName = ReadKey(mstrSECTION_DEF, "ExeFileName", "")
            AlternateExeFileName = ReadKey(mstrSECTION_DEF, "AlternateExeFileName", "")
        End If

        VerifyDisplayClassName = ToBoolean(ReadKey(mstrSECTION_DEF, "VerifyDisplayClassName", ""), True)
        ' NormalizeClassName writes DisplayClassName through its second argument. With
        ' verification off, the old class name stays.
        If VerifyDisplayClassName Then objTargetHelper.NormalizeClassName(ReadKey(mstrSECTION_DEF, "DisplayClassName", ""), DisplayClassName)
        DisplayClassNameMatchType = ToEnum(ReadKey(mstrSECTION_DEF, "DisplayClassNameMatchType", ""), genmClassNameMatchType.EXACT_MATCH)
        DisplayWndIsAChildWindow = ToBoolean(ReadKey(mstrSECTION_DEF, "DisplayWndIsAChildWindow", ""), False)

        ' Container verification defaults to False, unlike the exe and display-class checks.
        VerifyContainerClassName = ToBoolean(ReadKey(mstrSECTION_DEF, "VerifyContainerClassName", ""), False)
        If VerifyContainerClassName Then objTargetHelper.NormalizeClassName(ReadKey(mstrSECTION_DEF, "ContainerClassName", ""), ContainerClassName)
        ContainerClassNameMatchType = ToEnum(ReadKey(mstrSECTION_DEF, "ContainerClassNameMatchType", ""), genmClassNameMatchType.EXACT_MATCH)

        HllapiType = ToEnum(ReadKey(mstrSECTION_DEF, "HllapiType", ""), genmHllapiType.EHLLAPI_HLLAPI)
        HllapiFileName = ReadKey(mstrSECTION_DEF, "HllapiFileName", "")
        UseRelativeHllapiFilePath = ToBoolean(ReadKey(mstrSECTION_DEF, "UseRelativeHllapiFilePath", ""), True)
        HLLAPIFilePath = ReadKey(mstrSECTION_DEF, "HllapiFilePath", "")
        PComm4Default = ToBoolean(ReadKey(mstrSECTION_DEF, "PComm4Default", ""), False)
        StartupFunction = ToBoolean(ReadKey(mstrSECTION_DEF, "StartupFunction", ""), False)
        ColumnHorizontalAlignment = ToEnum(ReadKey(mstrSECTION_DEF, "ColumnHorizontalAlignment", ""), genmColumnHorizontalAlignment.COLUMN_LEFT_ALIGNED)
        RowVerticalAlignment = ToEnum(ReadKey(mstrSECTION_DEF, "RowVerticalAlignment", ""), genmRowVerticalAlignment.ROW_TOP_ALIGNED)
        CoordinatesReturned = ToEnum(ReadKey(mstrSECTION_DEF, "CoordinatesReturned", ""), genmEmulCoordinates.EMUL_COORDINATES_ONE_BASED)

        ' The list is cleared first so that reading again replaces the hosts instead of appending
        ' to them.
        mobjSupportedHosts.Clear()
        Dim intHostCount As Integer
        ' A missing or non-numeric Count leaves intHostCount at 0, and then no host section is
        ' read. Otherwise sections SupportedHost1 up to SupportedHost{Count} are read, each host
        ' defaulting to Unknown type and Enabled True.
        Integer.TryParse(ReadKey(mstrSECTION_HOSTS, "Count", "0"), intHostCount)
        For intHost As Integer = 1 To intHostCount
            Dim strSection As String = "SupportedHost" & intHost.ToString
            Dim objHost As New CSupportedHost
            With objHost
                .HostName = ReadKey(strSection, "HostName", "")
                .HostType = ToEnum(ReadKey(strSection, "HostType", ""), genmHostType.Unknown)
                .SearchCriteria = ReadKey(strSection, "SearchCriteria", "")
                .Enabled = ToBoolean(ReadKey(strSection, "Enabled", ""), True)
            End With
            mobjSupportedHosts.Add(objHost)
        Next intHost

        ReadEmulatorDefFromTextFile = True

        ' On success, errors raised while the helper is released are ignored.
        On Error Resume Next
        objTargetHelper = Nothing
        Exit Function

ErrorHandler:
        ' A trace entry is added only when Diag is set and tracing is on; MyPrintErr runs either
        ' way.
        If Diag IsNot Nothing AndAlso Diag.IsTraceOn Then Diag.AddTraceErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        MyPrintErr(MethodInfo.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' A key of the file named by FileName.
    ''' </summary>
    Private Function ReadKey(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        ' strDefault supplies the value for a missing key, such as the "0" read for Count.
        Return mobjIniHelper.GetPrivateProfileString(strSection, strKey, strDefault, FileName)
    End Function

    Private Shared Function ToBoolean(ByVal strValue As String, ByVal blnDefault As Boolean) As Boolean
        ' Accepts TRUE, 1 and YES, or FALSE, 0 and NO, in any case and with surrounding spaces.
        ' Any other text, including empty, gives blnDefault; for example, "on" with a default of
        ' True gives True.
        Select Case strValue.Trim.ToUpperInvariant
            Case "TRUE", "1", "YES" : Return True
            Case "FALSE", "0", "NO" : Return False
            Case Else : Return blnDefault
        End Select
    End Function

    Private Shared Function ToEnum(Of T As Structure)(ByVal strValue As String, ByVal venmDefault As T) As T
        Dim venmValue As T
        ' With ignoreCase set, a member name in any case or a number is accepted. An empty or
        ' blank value fails and returns venmDefault.
        If [Enum].TryParse(strValue.Trim, True, venmValue) Then Return venmValue
        Return venmDefault
    End Function

    Private Shared Function ParseDate(ByVal strDate As String, ByRef dtmDate As Date) As Boolean
        ' The current culture is tried first, then the invariant culture. The first that succeeds
        ' decides, so an ambiguous day-month string is read the current culture's way.
        Return Date.TryParse(strDate, dtmDate) OrElse
               Date.TryParse(strDate, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtmDate)
    End Function

    ''' <summary>
    ''' Only the host list and the Diag reference are dropped; the INI helper and all other
    ''' properties stay as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mobjSupportedHosts.Clear()
        Diag = Nothing
    End Sub

End Class
