Imports System.IO
Imports FOXEnum

''' <summary>
''' The Windows helper the parts call for paths, files, folders, INI files, names, GUIDs and
''' versions. Written with managed calls that work under Mono; see CWin32Helper.System.vb for
''' processes, services, network and screen.
''' </summary>
Partial Public Class CWin32Helper
    Implements IDisposable

    Private mobjDiag As FOXDiag.CDiag
    Private mobjWin32APIHelper As FOXWin32API.CWin32APIHelper

    Private Const mstrPROGRAM_DATA_FOLDER As String = "Foxtrot Suite"
    Private Shared ReadOnly mobjIniLock As New Object

    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
            If mobjWin32APIHelper IsNot Nothing Then mobjWin32APIHelper.Diag = value
        End Set
    End Property

    Public ReadOnly Property Win32APIHelper() As FOXWin32API.CWin32APIHelper
        Get
            If mobjWin32APIHelper Is Nothing Then mobjWin32APIHelper = New FOXWin32API.CWin32APIHelper With {.Diag = mobjDiag}
            Return mobjWin32APIHelper
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjWin32APIHelper IsNot Nothing Then mobjWin32APIHelper.Dispose()
        mobjWin32APIHelper = Nothing
        mobjDiag = Nothing
    End Sub

    ' ============================ paths ============================

    ''' <summary>Turns the backslashes the code writes into this system's separator.</summary>
    Private Shared Function LocalPath(ByVal strPath As String) As String
        If strPath Is Nothing Then Return ""
        If Path.DirectorySeparatorChar <> "\"c Then Return strPath.Replace("\"c, Path.DirectorySeparatorChar)
        Return strPath
    End Function

    ''' <summary>Joins a folder and a file name with exactly one separator.</summary>
    Public Function FinishPath(ByVal strPath As String, ByVal strFileName As String) As String
        Return Win32APIHelper.FinishPath(strPath, strFileName)
    End Function

    ''' <summary>
    ''' Splits a full path into its folder (with the trailing separator), the file name without
    ''' extension, and the extension (with its dot). strTableName gets the file name without
    ''' extension too (the table of a dBASE-style file); blnIsUNC tells a \\machine\share path.
    ''' An Access table written file!table ("C:\d\sales.mdb!Orders") gives the file as the path,
    ''' the table as file and table name, and no extension.
    ''' </summary>
    Public Sub GetPathElements(ByVal strFullPath As String, ByRef strPath As String, ByRef strFileName As String,
                               Optional ByRef strExt As String = "", Optional ByRef strTableName As String = "",
                               Optional ByRef blnIsUNC As Boolean = False)
        Dim strLocal As String = If(strFullPath, "")
        blnIsUNC = strLocal.StartsWith("\\") OrElse strLocal.StartsWith("//")
        strLocal = LocalPath(strLocal)
        Dim intBang As Integer = strLocal.LastIndexOf("!"c)
        If intBang > 0 AndAlso strLocal.IndexOf(Path.DirectorySeparatorChar, intBang) < 0 Then
            strPath = strLocal.Substring(0, intBang)
            strFileName = strLocal.Substring(intBang + 1)
            strExt = ""
            strTableName = strFileName
            Return
        End If
        Dim intSep As Integer = strLocal.LastIndexOf(Path.DirectorySeparatorChar)
        Dim strName As String = strLocal.Substring(intSep + 1)
        strPath = strLocal.Substring(0, intSep + 1)
        Dim intDot As Integer = strName.LastIndexOf("."c)
        If intDot >= 0 Then
            strExt = strName.Substring(intDot)
            strFileName = strName.Substring(0, intDot)
        Else
            strExt = ""
            strFileName = strName
        End If
        strTableName = strFileName
    End Sub

    ''' <summary>True when the file exists (a folder is not a file).</summary>
    Public Function FileExists(ByVal strFileName As String, Optional ByVal blnCheckNetwork As Boolean = True, Optional ByVal blnShowError As Boolean = False) As Boolean
        If String.IsNullOrEmpty(strFileName) Then Return False
        Return File.Exists(LocalPath(strFileName))
    End Function

    Public Function DirectoryExists(ByVal strDirectory As String) As Boolean
        If String.IsNullOrEmpty(strDirectory) Then Return False
        Return Directory.Exists(LocalPath(strDirectory))
    End Function

    ''' <summary>Creates every missing folder of the path. The error text is set on failure.</summary>
    Public Function CreateFolderPath(ByVal strFolderPath As String, ByRef strError As String) As Boolean
        Try
            If String.IsNullOrEmpty(strFolderPath) Then
                strError = "No folder path was given."
                Return False
            End If
            Directory.CreateDirectory(LocalPath(strFolderPath))
            strError = ""
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Copies a file; an existing target is replaced only when blnOverwrite is True.</summary>
    Public Function CopyFile(ByVal strSource As String, ByVal strDestination As String, Optional ByVal blnOverwrite As Boolean = True) As Boolean
        Try
            File.Copy(LocalPath(strSource), LocalPath(strDestination), blnOverwrite)
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    Public Function DeleteFile(ByVal strFileName As String) As Boolean
        Try
            If Not File.Exists(LocalPath(strFileName)) Then Return False
            File.Delete(LocalPath(strFileName))
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    Public Function RenameFile(ByVal strSource As String, ByVal strNewName As String) As Boolean
        Try
            File.Move(LocalPath(strSource), LocalPath(strNewName))
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes what a folder holds and keeps the folder. With blnUseRecycleBin the items are moved
    ''' to the user's trash (XDG Trash) instead.
    ''' </summary>
    Public Function EmptyDirectory(ByVal strDirectory As String, Optional ByVal blnUseRecycleBin As Boolean = False) As Boolean
        Try
            Dim strDir As String = LocalPath(strDirectory)
            If Not Directory.Exists(strDir) Then Return False
            Dim strTrash As String = FOXWin32API.CWin32APIHelper.GetTrashFolder()
            For Each strItem As String In Directory.GetFileSystemEntries(strDir)
                If blnUseRecycleBin Then
                    Dim strName As String = Path.GetFileName(strItem)
                    Dim strTarget As String = Path.Combine(strTrash, "files", strName)
                    Dim intCount As Integer = 1
                    While File.Exists(strTarget) OrElse Directory.Exists(strTarget)
                        strTarget = Path.Combine(strTrash, "files", strName & "." & intCount)
                        intCount += 1
                    End While
                    Directory.CreateDirectory(Path.Combine(strTrash, "info"))
                    Directory.CreateDirectory(Path.Combine(strTrash, "files"))
                    File.WriteAllText(Path.Combine(strTrash, "info", Path.GetFileName(strTarget) & ".trashinfo"),
                        "[Trash Info]" & vbLf & "Path=" & Uri.EscapeUriString(Path.GetFullPath(strItem)) & vbLf & "DeletionDate=" & Now.ToString("yyyy-MM-ddTHH:mm:ss") & vbLf)
                    If Directory.Exists(strItem) Then Directory.Move(strItem, strTarget) Else File.Move(strItem, strTarget)
                ElseIf Directory.Exists(strItem) Then
                    Directory.Delete(strItem, True)
                Else
                    File.Delete(strItem)
                End If
            Next
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the text is a well-formed path whose folder exists. strDirectory gets that
    ''' folder, strDriveOrMachine the drive ("C:"), the root ("/") or the machine of a UNC path.
    ''' </summary>
    Public Function IsValidPath(ByVal strPath As String, Optional ByRef strDirectory As String = "", Optional ByRef strDriveOrMachine As String = "", Optional ByRef blnIsUNC As Boolean = False) As Boolean
        strDirectory = ""
        strDriveOrMachine = ""
        blnIsUNC = False
        If String.IsNullOrWhiteSpace(strPath) Then Return False
        blnIsUNC = strPath.StartsWith("\\") OrElse strPath.StartsWith("//")
        Try
            Dim strLocal As String = LocalPath(strPath.Trim())
            If strLocal.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then Return False
            Dim strFull As String = Path.GetFullPath(strLocal)
            If blnIsUNC Then
                strDriveOrMachine = strPath.Substring(2).Split("\"c, "/"c)(0)
            Else
                strDriveOrMachine = If(strPath.Length >= 2 AndAlso strPath(1) = ":"c, strPath.Substring(0, 2), Path.GetPathRoot(strFull))
            End If
            strDirectory = If(Directory.Exists(strFull), strFull, Path.GetDirectoryName(strFull))
            Return Not String.IsNullOrEmpty(strDirectory) AndAlso Directory.Exists(strDirectory)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>True when the text is a rooted path with a file name whose folder exists.</summary>
    Public Function IsValidFullPath(ByVal strPath As String) As Boolean
        If String.IsNullOrWhiteSpace(strPath) Then Return False
        Dim strLocal As String = LocalPath(strPath.Trim())
        If Not Path.IsPathRooted(strLocal) OrElse strLocal.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then Return False
        If Path.GetFileName(strLocal) = "" OrElse Path.GetFileName(strLocal).IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return False
        Return IsValidPath(strPath)
    End Function

    ''' <summary>Text of a file name with the characters a file name may not hold replaced by "_".</summary>
    Public Function LegalizeFileName(ByVal strName As String) As String
        Dim sbName As New System.Text.StringBuilder(If(strName, ""))
        For Each chrBad As Char In Path.GetInvalidFileNameChars().Concat({"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
            sbName.Replace(chrBad, "_"c)
        Next
        Return sbName.ToString()
    End Function

    ''' <summary>A legal database field name: letters, digits and "_", starting with a letter, 10 characters at most (dBASE).</summary>
    Public Function LegalizeName(ByVal strName As String) As String
        Dim sbName As New System.Text.StringBuilder
        For Each chrItem As Char In If(strName, "").Trim()
            sbName.Append(If(Char.IsLetterOrDigit(chrItem) OrElse chrItem = "_"c, chrItem, "_"c))
        Next
        If sbName.Length = 0 OrElse Not Char.IsLetter(sbName(0)) Then sbName.Insert(0, "F")
        Return Left(sbName.ToString(), 10)
    End Function

    Public Function RemoveChar(ByVal strText As String, ByVal strChar As String) As String
        If String.IsNullOrEmpty(strText) OrElse String.IsNullOrEmpty(strChar) Then Return If(strText, "")
        Return strText.Replace(strChar, "")
    End Function

    ''' <summary>The text up to its first null character.</summary>
    Public Function StripNulls(ByVal strText As String) As String
        If strText Is Nothing Then Return ""
        Dim intPos As Integer = strText.IndexOf(ControlChars.NullChar)
        Return If(intPos >= 0, strText.Substring(0, intPos), strText)
    End Function

    ''' <summary>Writes a line of text; blnAppend keeps what the file holds, blnNewLineFirst starts a new line before it.</summary>
    Public Function WriteStringToTextFile(ByVal strFileName As String, ByVal strText As String, Optional ByVal blnAppend As Boolean = True, Optional ByVal blnNewLineFirst As Boolean = True) As Boolean
        Try
            Dim strOut As String = If(blnNewLineFirst, Environment.NewLine, "") & strText
            If blnAppend Then File.AppendAllText(LocalPath(strFileName), strOut) Else File.WriteAllText(LocalPath(strFileName), strOut)
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Looks for a file in the given folder, then in the program's folder and the PATH; "" when not found.</summary>
    Public Function GetExistingFilePath(ByVal strFileName As String, ByVal strPath As String, Optional ByVal blnSearchSystemPath As Boolean = False) As String
        Dim lstFolders As New List(Of String) From {strPath, GetLocalExePath()}
        If blnSearchSystemPath Then lstFolders.AddRange(If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator))
        For Each strFolder As String In lstFolders
            If String.IsNullOrEmpty(strFolder) Then Continue For
            Dim strFull As String = FinishPath(strFolder, strFileName)
            If File.Exists(strFull) Then Return strFull
        Next
        Return ""
    End Function

    ' ============================ INI files ============================

    ''' <summary>
    ''' Reads a key of an INI file as GetPrivateProfileString does: the default when the file,
    ''' section or key is missing; section and key names ignore case.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String, ByVal strFileName As String) As String
        SyncLock mobjIniLock
            Dim strFile As String = LocalPath(strFileName)
            If Not File.Exists(strFile) Then Return strDefault
            Dim blnInSection As Boolean = False
            For Each strLine As String In File.ReadAllLines(strFile)
                Dim strTrim As String = strLine.Trim()
                If strTrim.StartsWith("[") AndAlso strTrim.EndsWith("]") Then
                    blnInSection = String.Equals(strTrim.Substring(1, strTrim.Length - 2).Trim(), strSection, StringComparison.OrdinalIgnoreCase)
                ElseIf blnInSection AndAlso strTrim.Contains("=") AndAlso Not strTrim.StartsWith(";") Then
                    Dim intEq As Integer = strTrim.IndexOf("="c)
                    If String.Equals(strTrim.Substring(0, intEq).Trim(), strKey, StringComparison.OrdinalIgnoreCase) Then
                        Dim strValue As String = strTrim.Substring(intEq + 1).Trim()
                        If strValue.Length >= 2 AndAlso ((strValue.StartsWith("""") AndAlso strValue.EndsWith("""")) OrElse (strValue.StartsWith("'") AndAlso strValue.EndsWith("'"))) Then
                            strValue = strValue.Substring(1, strValue.Length - 2)
                        End If
                        Return strValue
                    End If
                End If
            Next
            Return strDefault
        End SyncLock
    End Function

    ''' <summary>
    ''' Writes a key of an INI file as WritePrivateProfileString does: replaces the key in its
    ''' section, or adds the section and key; a Nothing value deletes the key.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String, ByVal strFileName As String) As Boolean
        Try
            SyncLock mobjIniLock
                Dim strFile As String = LocalPath(strFileName)
                Dim lstLines As New List(Of String)
                If File.Exists(strFile) Then lstLines.AddRange(File.ReadAllLines(strFile))
                Dim intSection As Integer = -1
                Dim intInsert As Integer = -1
                For intIdx As Integer = 0 To lstLines.Count - 1
                    Dim strTrim As String = lstLines(intIdx).Trim()
                    If strTrim.StartsWith("[") AndAlso strTrim.EndsWith("]") Then
                        If intSection >= 0 Then Exit For
                        If String.Equals(strTrim.Substring(1, strTrim.Length - 2).Trim(), strSection, StringComparison.OrdinalIgnoreCase) Then
                            intSection = intIdx
                            intInsert = intIdx + 1
                        End If
                    ElseIf intSection >= 0 AndAlso strTrim.Contains("=") Then
                        If String.Equals(strTrim.Substring(0, strTrim.IndexOf("="c)).Trim(), strKey, StringComparison.OrdinalIgnoreCase) Then
                            If strValue Is Nothing Then lstLines.RemoveAt(intIdx) Else lstLines(intIdx) = strKey & "=" & strValue
                            File.WriteAllLines(strFile, lstLines)
                            Return True
                        End If
                        intInsert = intIdx + 1
                    End If
                Next
                If strValue Is Nothing Then Return True
                If intSection < 0 Then
                    lstLines.Add("[" & strSection & "]")
                    intInsert = lstLines.Count
                End If
                lstLines.Insert(intInsert, strKey & "=" & strValue)
                Dim strDir As String = Path.GetDirectoryName(Path.GetFullPath(strFile))
                If Not Directory.Exists(strDir) Then Directory.CreateDirectory(strDir)
                File.WriteAllLines(strFile, lstLines)
                Return True
            End SyncLock
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ' ============================ keys, GUIDs, text ============================

    ''' <summary>The collection key of a name: trimmed and upper case, so names ignore case.</summary>
    Public Function GenerateKey(ByVal strName As String) As String
        Return UCase(Trim(If(strName, "")))
    End Function

    ''' <summary>A new GUID as text, upper case by default, with braces only when asked.</summary>
    Public Function GenerateGUID(Optional ByVal blnUpperCase As Boolean = True, Optional ByVal blnWithBraces As Boolean = False) As String
        Dim strGUID As String = Guid.NewGuid().ToString(If(blnWithBraces, "B", "D"))
        Return If(blnUpperCase, strGUID.ToUpperInvariant(), strGUID)
    End Function

    ''' <summary>Hex text of bytes, with a leading "0x" when asked (the form SQL takes for binary).</summary>
    Public Function ConvertByteArrayToHexString(ByVal aryBytes() As Byte, Optional ByVal blnPrefix0x As Boolean = False) As String
        Dim sbHex As New System.Text.StringBuilder(If(blnPrefix0x, "0x", ""))
        If aryBytes IsNot Nothing Then
            For Each bytItem As Byte In aryBytes
                sbHex.Append(bytItem.ToString("X2"))
            Next
        End If
        Return sbHex.ToString()
    End Function

    ''' <summary>Boolean of a field value written as text (Y/YES/T/TRUE/1/-1/ON are True).</summary>
    Public Function strBool(ByVal objValue As Object) As Boolean
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return False
        If TypeOf objValue Is Boolean Then Return CBool(objValue)
        Select Case UCase(Trim(CStr(objValue)))
            Case "Y", "YES", "T", "TRUE", "1", "-1", "ON", "X"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Splits one delimited line into aryTokens(1..n) (index 0 unused), honouring double quotes,
    ''' and returns n.
    ''' </summary>
    Public Function DelimitedtoFixed(ByVal strLine As String, ByRef aryTokens() As String, ByVal intDelimCode As Integer, ByVal strDelimiter As String) As Integer
        Dim lstTokens As New List(Of String) From {""}
        Dim sbToken As New System.Text.StringBuilder
        Dim blnInQuotes As Boolean = False
        Dim chrDelim As Char = If(String.IsNullOrEmpty(strDelimiter), ","c, strDelimiter(0))
        strLine = If(strLine, "")
        Dim intIdx As Integer = 0
        While intIdx < strLine.Length
            Dim chrItem As Char = strLine(intIdx)
            If chrItem = """"c Then
                If blnInQuotes AndAlso intIdx + 1 < strLine.Length AndAlso strLine(intIdx + 1) = """"c Then
                    sbToken.Append(""""c)
                    intIdx += 1
                Else
                    blnInQuotes = Not blnInQuotes
                End If
            ElseIf chrItem = chrDelim AndAlso Not blnInQuotes Then
                lstTokens.Add(sbToken.ToString())
                sbToken.Clear()
            Else
                sbToken.Append(chrItem)
            End If
            intIdx += 1
        End While
        lstTokens.Add(sbToken.ToString())
        aryTokens = lstTokens.ToArray()
        Return lstTokens.Count - 1
    End Function

    ' ============================ numbers and versions ============================

    ''' <summary>
    ''' Compares version 1 (major, minor, revision) with version 2 as the comparison asks:
    ''' lower (first below second), or newer-or-equal (first at or above second).
    ''' </summary>
    Public Function CompareVersion(ByVal intMajor1 As Integer, ByVal intMinor1 As Integer, ByVal intRevision1 As Integer,
                                   ByVal enmComparison As genmVersionComparison,
                                   ByVal intMajor2 As Integer, ByVal intMinor2 As Integer, ByVal intRevision2 As Integer) As Boolean
        Dim objFirst As New Version(Math.Max(0, intMajor1), Math.Max(0, intMinor1), Math.Max(0, intRevision1))
        Dim objSecond As New Version(Math.Max(0, intMajor2), Math.Max(0, intMinor2), Math.Max(0, intRevision2))
        Select Case enmComparison
            Case genmVersionComparison.enmFirstVersionLowerThanSecond, genmVersionComparison.enmVersionLess
                Return objFirst < objSecond
            Case genmVersionComparison.enmVersionNewer_EqualTo
                Return objFirst >= objSecond
            Case Else
                Return objFirst = objSecond
        End Select
    End Function

    ''' <summary>Rounds up to the next multiple of the interval.</summary>
    Public Function RoundUp(ByVal dblValue As Double, ByVal dblInterval As Double) As Double
        If dblInterval <= 0 Then Return Math.Ceiling(dblValue)
        Return Math.Ceiling(dblValue / dblInterval) * dblInterval
    End Function

    Private Shared ReadOnly mobjRandom As New Random()

    ''' <summary>A random whole number from intLow to intHigh, both included.</summary>
    Public Function GetRandomNumber(ByVal intLow As Integer, ByVal intHigh As Integer) As Integer
        If intHigh < intLow Then Return intLow
        SyncLock mobjRandom
            Return mobjRandom.Next(intLow, intHigh + 1)
        End SyncLock
    End Function

    ''' <summary>Time left as "hh:mm:ss" for lngRecords still to do at dblRecordsPerMinute.</summary>
    Public Function CalcTimeRem(ByVal dblRecordsPerMinute As Double, ByVal lngRecords As Long) As String
        If dblRecordsPerMinute <= 0 Then Return ""
        Dim objLeft As TimeSpan = TimeSpan.FromMinutes(lngRecords / dblRecordsPerMinute)
        Return Math.Floor(objLeft.TotalHours).ToString("00") & ":" & objLeft.Minutes.ToString("00") & ":" & objLeft.Seconds.ToString("00")
    End Function

    Private Sub TraceError(ByVal ex As Exception)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(New StackFrame(1).GetMethod(), "ERROR: " & ex.Message, 0, 0, True)
    End Sub

End Class
