Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

''' <summary>
''' The Win32 API calls the parts make, each done with managed calls that work under Mono.
''' Calls on the workstation itself (lock, CD tray, shares) go to CWorkstationStandIn.
''' </summary>
Public Class CWin32APIHelper
    Implements IDisposable

    ''' <summary>One network share of this computer.</summary>
    Public Structure udtNetworkShares
        Public ShareName As String
        Public SharePath As String
        Public Remark As String
    End Structure

    Private mobjDiag As FOXDiag.CDiag
    Private Shared ReadOnly mdicRemarks As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjDiag = Nothing
    End Sub

    ''' <summary>
    ''' Joins a folder and a file name with one separator. Backslashes become this system's
    ''' separator, so "C:\x" style parts written by the code still make a usable path here.
    ''' </summary>
    Public Function FinishPath(ByVal strPath As String, ByVal strFileName As String) As String
        Dim chrSep As Char = Path.DirectorySeparatorChar
        strPath = If(strPath, "")
        strFileName = If(strFileName, "")
        If chrSep <> "\"c Then
            strPath = strPath.Replace("\"c, chrSep)
            strFileName = strFileName.Replace("\"c, chrSep)
        End If
        If strPath = "" Then Return strFileName
        If Not strPath.EndsWith(chrSep) Then strPath &= chrSep
        Return strPath & strFileName.TrimStart(chrSep)
    End Function

    ''' <summary>
    ''' Domain of a machine (NetWkstaGetInfo level 101). Only this machine's domain is known here;
    ''' another machine's gives "".
    ''' </summary>
    Public Function GetDomainName(ByVal strMachineName As String, Optional ByVal intLevel As Integer = 101) As String
        If String.IsNullOrEmpty(strMachineName) OrElse String.Equals(strMachineName, Environment.MachineName, StringComparison.OrdinalIgnoreCase) _
            OrElse strMachineName = "." OrElse String.Equals(strMachineName, "localhost", StringComparison.OrdinalIgnoreCase) Then
            Return Environment.UserDomainName
        End If
        Return ""
    End Function

    ''' <summary>Fills the array with the shares of this computer (those created through CreateFolderShare).</summary>
    Public Function GetComputersNetworkShares(ByRef aryNetworkShares() As udtNetworkShares) As Boolean
        Dim lstShares As New List(Of udtNetworkShares)
        For Each kvp As KeyValuePair(Of String, String) In CWorkstationStandIn.Shares()
            Dim udtShare As New udtNetworkShares With {.ShareName = kvp.Key, .SharePath = kvp.Value}
            SyncLock mdicRemarks
                If mdicRemarks.ContainsKey(kvp.Key) Then udtShare.Remark = mdicRemarks(kvp.Key)
            End SyncLock
            lstShares.Add(udtShare)
        Next
        aryNetworkShares = lstShares.ToArray()
        Return aryNetworkShares.Length > 0
    End Function

    ''' <summary>Adds the IPv4 addresses of the working interfaces of the given type.</summary>
    Public Function GetLocalIPv4Address(ByVal enmType As NetworkInterfaceType, ByRef lstAddresses As List(Of String)) As Boolean
        If lstAddresses Is Nothing Then lstAddresses = New List(Of String)
        For Each objNic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If objNic.NetworkInterfaceType = enmType AndAlso objNic.OperationalStatus = OperationalStatus.Up Then
                For Each objAddr As UnicastIPAddressInformation In objNic.GetIPProperties().UnicastAddresses
                    If objAddr.Address.AddressFamily = AddressFamily.InterNetwork Then lstAddresses.Add(objAddr.Address.ToString())
                Next
            End If
        Next
        Return lstAddresses.Count > 0
    End Function

    ''' <summary>True when the window of this handle is a minimized form of this program.</summary>
    Public Function IsIconic_API(ByVal hWnd As IntPtr) As Boolean
        Dim objForm As Form = TryCast(Control.FromHandle(hWnd), Form)
        Return objForm IsNot Nothing AndAlso objForm.WindowState = FormWindowState.Minimized
    End Function

    Public Function OpenClipboardHelper(ByVal hWnd As IntPtr) As Boolean
        Return True
    End Function

    Public Function EmptyClipboardHelper() As Boolean
        Try
            Clipboard.Clear()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CloseClipboardHelper() As Boolean
        Return True
    End Function

    ' ODBC: handles are plain counters; browsing SQL servers lists this machine, where the
    ' project's SQL Server connections are served.
    Private Shared mintNextHandle As Integer = 0

    Public Function SQLAllocEnvHelper(ByRef lngEnvHandle As IntPtr) As Short
        lngEnvHandle = New IntPtr(Threading.Interlocked.Increment(mintNextHandle))
        Return 0
    End Function

    Public Function SQLAllocConnectHelper(ByVal lngEnvHandle As IntPtr, ByRef lngConHandle As IntPtr) As Short
        If lngEnvHandle = IntPtr.Zero Then Return -2
        lngConHandle = New IntPtr(Threading.Interlocked.Increment(mintNextHandle))
        Return 0
    End Function

    ''' <summary>
    ''' Answers a browse request in SQLBrowseConnect's form ("SERVER:Server={a,b};"). The length
    ''' needed is returned in intOutLen; the text goes into sbOut when it has room for it.
    ''' </summary>
    Public Function SQLBrowseConnectHelper(ByVal lngConHandle As IntPtr, ByVal strConnIn As String, ByVal intConnInLen As Integer,
                                           ByVal sbOut As System.Text.StringBuilder, ByVal intOutMax As Integer, ByRef intOutLen As Short) As Short
        If lngConHandle = IntPtr.Zero Then Return -2
        If InStr(1, strConnIn, "SQL Server", CompareMethod.Text) = 0 Then
            intOutLen = 0
            Return -1
        End If
        Dim strOut As String = "SERVER:Server={" & Environment.MachineName & "};UID:Login ID=?;PWD:Password=?;*APP:AppName=?;*WSID:WorkStation ID=?"
        intOutLen = CShort(strOut.Length)
        If sbOut IsNot Nothing AndAlso intOutMax > strOut.Length Then
            sbOut.Clear()
            sbOut.Append(strOut)
        End If
        Return 99
    End Function

    ''' <summary>Fills the buffer with the root of each drive, each ended by a null character.</summary>
    Public Function GetLogicalDriveStringsHelper(ByVal intBufferLength As Integer, ByRef aryBuffer() As Char) As Integer
        Dim strDrives As String = ""
        For Each objDrive As DriveInfo In DriveInfo.GetDrives()
            strDrives &= objDrive.Name & ControlChars.NullChar
        Next
        If aryBuffer Is Nothing OrElse strDrives.Length > Math.Min(intBufferLength, aryBuffer.Length) Then Return strDrives.Length
        strDrives.CopyTo(0, aryBuffer, 0, strDrives.Length)
        Return strDrives.Length
    End Function

    ''' <summary>
    ''' Shares a folder (on the workstation stand-in). intRetCode is 0 when shared now and 22
    ''' (ERROR_ALREADY_SHARED) when the name was shared already.
    ''' </summary>
    Public Function CreateFolderShare(ByVal strFolderPath As String, ByVal strShareName As String, ByVal strRemark As String, ByRef intRetCode As Integer) As Boolean
        If Not Directory.Exists(strFolderPath) Then
            intRetCode = 2
            Return False
        End If
        If CWorkstationStandIn.AddShare(strShareName, strFolderPath) Then
            SyncLock mdicRemarks
                mdicRemarks(strShareName) = strRemark
            End SyncLock
            intRetCode = 0
        Else
            intRetCode = 22
        End If
        Return True
    End Function

    ''' <summary>
    ''' Grants a user rights on a folder. The rights are recorded on the workstation stand-in; the
    ''' folder must exist.
    ''' </summary>
    Public Function SetFolderPermissions(ByVal strPath As String, ByVal strDomain As String, ByVal strUser As String,
                                         ByVal blnRead As Boolean, ByVal blnWrite As Boolean, ByVal blnModify As Boolean,
                                         ByVal blnReadExecute As Boolean, ByVal blnFullControl As Boolean) As Boolean
        If Not Directory.Exists(strPath) Then Return False
        CWorkstationStandIn.RecordAction("SetFolderPermissions " & strPath & " " & strDomain & "\" & strUser &
            If(blnFullControl, " FullControl", If(blnModify, " Modify", If(blnWrite, " Write", If(blnReadExecute, " ReadExecute", If(blnRead, " Read", ""))))))
        Return True
    End Function

    ''' <summary>Opens or closes the CD tray of the workstation stand-in.</summary>
    Public Function OpenCloseCDTray(ByVal blnOpen As Boolean) As Boolean
        CWorkstationStandIn.IsCDTrayOpen = blnOpen
        CWorkstationStandIn.RecordAction(If(blnOpen, "OpenCDTray", "CloseCDTray"))
        Return True
    End Function

    ''' <summary>
    ''' Empties the desktop trash of this user (XDG Trash folder). Returns 0 (S_OK) on success.
    ''' </summary>
    Public Function SHEmptyRecycleBinHelper(ByVal hWnd As IntPtr, ByVal strRootPath As String, ByVal intFlags As UInteger) As Integer
        Try
            Dim strTrash As String = GetTrashFolder()
            For Each strSub As String In {"files", "info"}
                Dim strDir As String = Path.Combine(strTrash, strSub)
                If Directory.Exists(strDir) Then
                    For Each strFile As String In Directory.GetFiles(strDir)
                        File.Delete(strFile)
                    Next
                    For Each strFolder As String In Directory.GetDirectories(strDir)
                        Directory.Delete(strFolder, True)
                    Next
                End If
            Next
            Return 0
        Catch ex As Exception
            Return Marshal.GetHRForException(ex)
        End Try
    End Function

    ''' <summary>The user's trash folder ($XDG_DATA_HOME/Trash).</summary>
    Public Shared Function GetTrashFolder() As String
        Dim strData As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        If String.IsNullOrEmpty(strData) Then strData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".local", "share")
        Return Path.Combine(strData, "Trash")
    End Function

    ''' <summary>Locks the workstation stand-in (never this machine's session).</summary>
    Public Function LockWorkStationHelper() As Boolean
        CWorkstationStandIn.IsLocked = True
        CWorkstationStandIn.RecordAction("LockWorkStation")
        Return True
    End Function

End Class
