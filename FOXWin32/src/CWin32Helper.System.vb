Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports FOXEnum

' Folders, machine and network, processes, services, windows and screen, zip, ODBC.
Partial Public Class CWin32Helper

    ' ============================ folders ============================

    ''' <summary>
    ''' The suite's data folder (ProgramData\Foxtrot Suite), ended by a separator. Where the common
    ''' data folder cannot be written (a Linux user's /usr/share), the user's data folder is used.
    ''' </summary>
    Public Function GetFoxtrotProgramDataFolder() As String
        Dim strFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), mstrPROGRAM_DATA_FOLDER)
        If Not CanWriteFolder(strFolder) Then
            strFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), mstrPROGRAM_DATA_FOLDER)
            Directory.CreateDirectory(strFolder)
        End If
        Return strFolder & Path.DirectorySeparatorChar
    End Function

    Private Shared Function CanWriteFolder(ByVal strFolder As String) As Boolean
        Try
            Directory.CreateDirectory(strFolder)
            Dim strTest As String = Path.Combine(strFolder, "." & Guid.NewGuid().ToString("N"))
            File.WriteAllText(strTest, "")
            File.Delete(strTest)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The folder of the preference files (FTSessionControl.cfg): the suite's data folder, created when missing.</summary>
    Public Function GetDefaultPrefsPath(ByRef strError As String, Optional ByVal blnCreateIfMissing As Boolean = True) As String
        Try
            strError = ""
            Dim strFolder As String = GetFoxtrotProgramDataFolder()
            If blnCreateIfMissing Then Directory.CreateDirectory(strFolder)
            Return strFolder
        Catch ex As Exception
            strError = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>The folder of the custom emulator definitions (data folder\Emulators), created when missing.</summary>
    Public Function GetDefaultEmulatorsPath(ByRef strError As String) As String
        Try
            strError = ""
            Dim strFolder As String = FinishPath(GetFoxtrotProgramDataFolder(), "Emulators")
            Directory.CreateDirectory(strFolder)
            Return strFolder
        Catch ex As Exception
            strError = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>The folder of the running program, ended by a separator.</summary>
    Public Function GetLocalExePath() As String
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        If Not strFolder.EndsWith(Path.DirectorySeparatorChar) Then strFolder &= Path.DirectorySeparatorChar
        Return strFolder
    End Function

    ''' <summary>Where the program's files are redirected when its folder is restricted: LocalAppData\VirtualStore\(program folder).</summary>
    Public Function GetLocalExeVirtualDirectory() As String
        Dim strExe As String = GetLocalExePath()
        Dim strRoot As String = Path.GetPathRoot(strExe)
        Return FinishPath(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "VirtualStore"), strExe.Substring(strRoot.Length))
    End Function

    ''' <summary>True when a licence file (*.lf) lies in the program's virtual store folder, which goes into strVirtualPath.</summary>
    Public Function CheckVirtualStoreForelicenseFile(ByRef strVirtualPath As String) As Boolean
        Dim strFolder As String = GetLocalExeVirtualDirectory()
        If Directory.Exists(strFolder) AndAlso Directory.GetFiles(strFolder, "*.lf").Length > 0 Then
            strVirtualPath = strFolder
            Return True
        End If
        Return False
    End Function

    ''' <summary>True when the path lies in a system folder that a standard user may not write to.</summary>
    Public Function IsInWindowsRestrictedFolder(ByVal strPath As String) As Boolean
        If String.IsNullOrEmpty(strPath) Then Return False
        Dim strFull As String
        Try
            strFull = Path.GetFullPath(LocalPath(strPath))
        Catch ex As Exception
            Return False
        End Try
        For Each enmFolder As Environment.SpecialFolder In {Environment.SpecialFolder.ProgramFiles, Environment.SpecialFolder.ProgramFilesX86, Environment.SpecialFolder.Windows, Environment.SpecialFolder.System}
            Dim strFolder As String = Environment.GetFolderPath(enmFolder)
            If strFolder <> "" AndAlso strFolder <> "/" AndAlso strFull.StartsWith(strFolder, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>True on a system that redirects writes in restricted folders to a virtual store (Windows Vista and later).</summary>
    Public Function IsRestrictedFolderOperatingSystem() As Boolean
        Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6
    End Function

    ''' <summary>The path of a known folder of this user (desktop, documents, music...); False when the system has none.</summary>
    Public Function GetKnownFolder(ByVal enmFolder As genmKnownFolder, ByRef strPath As String) As Boolean
        Dim strHome As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
        Dim strPublic As String = Environment.GetEnvironmentVariable("PUBLIC")
        If String.IsNullOrEmpty(strPublic) Then strPublic = Path.Combine(strHome, "Public")
        Select Case enmFolder
            Case genmKnownFolder.KF_Contacts : strPath = Path.Combine(strHome, "Contacts")
            Case genmKnownFolder.KF_Desktop : strPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case genmKnownFolder.KF_Downloads : strPath = Path.Combine(strHome, "Downloads")
            Case genmKnownFolder.KF_Favorites : strPath = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Case genmKnownFolder.KF_Games : strPath = Path.Combine(strHome, "Saved Games")
            Case genmKnownFolder.KF_HistoryFolder : strPath = Environment.GetFolderPath(Environment.SpecialFolder.History)
            Case genmKnownFolder.KF_Documents : strPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Case genmKnownFolder.KF_Music : strPath = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
            Case genmKnownFolder.KF_Pictures : strPath = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Case genmKnownFolder.KF_Playlists : strPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyMusic), "Playlists")
            Case genmKnownFolder.KF_Videos : strPath = Environment.GetFolderPath(Environment.SpecialFolder.MyVideos)
            Case genmKnownFolder.KF_PublicDesktop : strPath = Path.Combine(strPublic, "Desktop")
            Case genmKnownFolder.KF_PublicDocuments : strPath = Path.Combine(strPublic, "Documents")
            Case genmKnownFolder.KF_PublicDownloads : strPath = Path.Combine(strPublic, "Downloads")
            Case genmKnownFolder.KF_PublicMusic : strPath = Path.Combine(strPublic, "Music")
            Case genmKnownFolder.KF_PublicPictures : strPath = Path.Combine(strPublic, "Pictures")
            Case genmKnownFolder.KF_PublicVideos : strPath = Path.Combine(strPublic, "Videos")
            Case genmKnownFolder.KF_StartMenu : strPath = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
            Case genmKnownFolder.KF_Startup : strPath = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            Case Else : strPath = ""
        End Select
        Return Not String.IsNullOrEmpty(strPath)
    End Function

    ' ============================ machine and network ============================

    Public Function GetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>This machine's first IPv4 address (not loopback), or 127.0.0.1 when it has none.</summary>
    Public Function GetLocalIPAddress(Optional ByVal enmType As genmIPAddressTypes = genmIPAddressTypes.genmIPAddressType_LocalNetwork) As String
        Try
            For Each objNic As NetworkInformation.NetworkInterface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                If objNic.OperationalStatus <> NetworkInformation.OperationalStatus.Up OrElse objNic.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.Loopback Then Continue For
                For Each objAddr As NetworkInformation.UnicastIPAddressInformation In objNic.GetIPProperties().UnicastAddresses
                    If objAddr.Address.AddressFamily = AddressFamily.InterNetwork Then Return objAddr.Address.ToString()
                Next
            Next
        Catch ex As Exception
            TraceError(ex)
        End Try
        Return IPAddress.Loopback.ToString()
    End Function

    ''' <summary>Host name (upper case) of an IP address or name; the text itself when it cannot be resolved.</summary>
    Public Function GetHostNameFromIPAddress(ByVal strAddress As String) As String
        Try
            Dim strHost As String = Dns.GetHostEntry(strAddress).HostName
            Return strHost.Split("."c)(0).ToUpperInvariant()
        Catch ex As Exception
            Return If(strAddress, "").ToUpperInvariant()
        End Try
    End Function

    ''' <summary>The keyword of a URL's domain ("www.example.com/x" gives "example"); False when it has no domain.</summary>
    Public Function GetDomainKeywordFromURL(ByVal strURL As String, ByRef strKeyword As String) As Boolean
        Dim strHost As String = GetUrlHost(strURL)
        Dim aryParts() As String = strHost.Split("."c)
        If strHost = "" OrElse aryParts.Length < 2 Then Return False
        strKeyword = aryParts(aryParts.Length - 2)
        Return strKeyword <> ""
    End Function

    ''' <summary>True for a local file, a host without dots, or a private address; strNetworkAddress gets the host or path.</summary>
    Public Function IsIntranet(ByVal strURL As String, ByRef strNetworkAddress As String) As Boolean
        strURL = If(strURL, "").Trim()
        If strURL.StartsWith("file:", StringComparison.OrdinalIgnoreCase) OrElse (strURL.Length > 1 AndAlso strURL(1) = ":"c) OrElse strURL.StartsWith("\\") Then
            strNetworkAddress = strURL
            Return True
        End If
        Dim strHost As String = GetUrlHost(strURL)
        strNetworkAddress = strHost
        If strHost = "" Then Return False
        If Not strHost.Contains(".") Then Return True
        Dim objIP As IPAddress = Nothing
        If IPAddress.TryParse(strHost, objIP) AndAlso objIP.AddressFamily = AddressFamily.InterNetwork Then
            Dim aryAddressBytes() As Byte = objIP.GetAddressBytes()
            Return aryAddressBytes(0) = 10 OrElse aryAddressBytes(0) = 127 OrElse (aryAddressBytes(0) = 172 AndAlso aryAddressBytes(1) >= 16 AndAlso aryAddressBytes(1) <= 31) OrElse (aryAddressBytes(0) = 192 AndAlso aryAddressBytes(1) = 168)
        End If
        Return False
    End Function

    Public Function IsFTP(ByVal strURL As String) As Boolean
        Return If(strURL, "").Trim().StartsWith("ftp", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function GetUrlHost(ByVal strURL As String) As String
        strURL = If(strURL, "").Trim()
        If strURL = "" Then Return ""
        If Not strURL.Contains("://") Then strURL = "http://" & strURL
        Dim objUri As Uri = Nothing
        If Uri.TryCreate(strURL, UriKind.Absolute, objUri) Then Return objUri.Host
        Return ""
    End Function

    ' Drives mapped through MapDrive: letter ("X:") to folder.
    Private Shared ReadOnly mdicMappedDrives As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function DriveKey(ByVal strDrive As String) As String
        strDrive = If(strDrive, "").Trim()
        If strDrive = "" Then Return ""
        Return Char.ToUpperInvariant(strDrive(0)) & ":"
    End Function

    ''' <summary>
    ''' Maps a drive letter to a folder (a share \\machine\share or a local folder). The folder
    ''' must exist; the mapping is kept for this program's run.
    ''' </summary>
    Public Function MapDrive(ByVal strDriveLetter As String, ByVal strFolderPath As String, ByVal blnUseCredentials As Boolean, ByRef strError As String,
                             Optional ByVal strUsername As String = "", Optional ByVal strPassword As String = "") As Boolean
        Dim strKey As String = DriveKey(strDriveLetter)
        SyncLock mdicMappedDrives
            If strKey = "" Then
                strError = "No drive letter was given."
            ElseIf mdicMappedDrives.ContainsKey(strKey) Then
                strError = "The drive " & strKey & " is already in use."
            ElseIf Not Directory.Exists(LocalPath(strFolderPath)) AndAlso Not strFolderPath.StartsWith("\\") Then
                strError = "The network path " & strFolderPath & " was not found."
            Else
                mdicMappedDrives(strKey) = strFolderPath
                strError = ""
                Return True
            End If
        End SyncLock
        Return False
    End Function

    Public Function UnmapDrive(ByVal strDriveLetter As String, ByVal blnForce As Boolean, ByRef strError As String) As Boolean
        SyncLock mdicMappedDrives
            If mdicMappedDrives.Remove(DriveKey(strDriveLetter)) Then
                strError = ""
                Return True
            End If
        End SyncLock
        strError = "The drive " & DriveKey(strDriveLetter) & " is not mapped."
        Return False
    End Function

    ''' <summary>True when the drive is mapped or is a drive (or mount) of this system; strResult says which.</summary>
    Public Function DriveExists(ByVal strDrive As String, ByRef strResult As String) As Boolean
        SyncLock mdicMappedDrives
            If mdicMappedDrives.ContainsKey(DriveKey(strDrive)) Then
                strResult = mdicMappedDrives(DriveKey(strDrive))
                Return True
            End If
        End SyncLock
        For Each objDrive As DriveInfo In DriveInfo.GetDrives()
            If String.Equals(objDrive.Name.TrimEnd("\"c), If(strDrive, "").TrimEnd("\"c), StringComparison.OrdinalIgnoreCase) Then
                strResult = objDrive.Name
                Return True
            End If
        Next
        strResult = ""
        Return False
    End Function

    ''' <summary>The UNC path a drive letter is mapped to; strMachineName gets its machine.</summary>
    Public Function GetUNCPath(ByVal strDriveLetter As String, ByRef strMachineName As String) As String
        Dim strTarget As String = ""
        SyncLock mdicMappedDrives
            mdicMappedDrives.TryGetValue(DriveKey(strDriveLetter), strTarget)
        End SyncLock
        If String.IsNullOrEmpty(strTarget) Then Return ""
        strMachineName = If(strTarget.StartsWith("\\"), strTarget.Substring(2).Split("\"c)(0), Environment.MachineName)
        Return strTarget
    End Function

    ''' <summary>Tells whether a path is local, on a mapped drive, or a UNC path; False for an empty path.</summary>
    Public Function IsLocalPath(ByVal strPath As String, ByRef blnIsLocalPath As Boolean, ByRef blnIsMappedDrive As Boolean, ByRef blnIsUNCPath As Boolean) As Boolean
        blnIsUNCPath = False
        blnIsMappedDrive = False
        blnIsLocalPath = False
        If String.IsNullOrWhiteSpace(strPath) Then Return False
        strPath = strPath.Trim()
        If strPath.StartsWith("\\") OrElse strPath.StartsWith("//") Then
            blnIsUNCPath = True
        Else
            SyncLock mdicMappedDrives
                blnIsMappedDrive = strPath.Length > 1 AndAlso strPath(1) = ":"c AndAlso mdicMappedDrives.ContainsKey(DriveKey(strPath))
            End SyncLock
            blnIsLocalPath = Not blnIsMappedDrive
        End If
        Return True
    End Function

    ' ============================ processes ============================

    Private Shared Function ProcessName(ByVal strProcess As String) As String
        strProcess = Path.GetFileName(LocalPath(If(strProcess, "").Trim()))
        If strProcess.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then strProcess = strProcess.Substring(0, strProcess.Length - 4)
        Return strProcess
    End Function

    ''' <summary>
    ''' The processes of a program name. A .NET program run by Mono shows as "mono", so its
    ''' command line is looked at too.
    ''' </summary>
    Private Shared Function FindProcesses(ByVal strProcess As String) As List(Of Process)
        Dim strName As String = ProcessName(strProcess)
        Dim lstFound As New List(Of Process)(Process.GetProcessesByName(strName))
        If lstFound.Count = 0 AndAlso strName <> "" Then
            For Each objProc As Process In Process.GetProcesses()
                Try
                    Dim strCmd As String = "/proc/" & objProc.Id & "/cmdline"
                    If File.Exists(strCmd) Then
                        For Each strArg As String In File.ReadAllText(strCmd).Split(ControlChars.NullChar)
                            If String.Equals(ProcessName(strArg), strName, StringComparison.OrdinalIgnoreCase) AndAlso strArg.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then
                                lstFound.Add(objProc)
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
        Return lstFound
    End Function

    ''' <summary>True when a process of that program runs; hWnd gets its main window handle.</summary>
    Public Function IsProcessRunning(ByVal strProcess As String, Optional ByRef hWnd As IntPtr = Nothing) As Boolean
        Dim lstFound As List(Of Process) = FindProcesses(strProcess)
        If lstFound.Count = 0 Then Return False
        Try
            hWnd = lstFound(0).MainWindowHandle
        Catch ex As Exception
            hWnd = IntPtr.Zero
        End Try
        Return True
    End Function

    ''' <summary>Ends every process of that program; False when none was found or one could not be ended.</summary>
    Public Function KillProcess(ByVal strProcess As String) As Boolean
        Dim lstFound As List(Of Process) = FindProcesses(strProcess)
        If lstFound.Count = 0 Then Return False
        Try
            For Each objProc As Process In lstFound
                If objProc.Id <> Process.GetCurrentProcess().Id Then objProc.Kill()
            Next
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Opens a file or starts a program; a .exe is run by Mono where Windows programs are not native.</summary>
    Public Function StartProcess(ByVal strFile As String, Optional ByVal strArguments As String = "") As Boolean
        Try
            Return RunProgram(LocalPath(strFile), strArguments) IsNot Nothing
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    Private Shared Function RunProgram(ByVal strFile As String, ByVal strArguments As String) As Process
        If strFile.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) AndAlso Path.DirectorySeparatorChar = "/"c Then
            Return Process.Start(New ProcessStartInfo("mono", """" & strFile & """ " & strArguments) With {.UseShellExecute = False})
        End If
        Return Process.Start(New ProcessStartInfo(strFile, strArguments) With {.UseShellExecute = True})
    End Function

    Private Shared mobjFoxtrot64 As Process

    ''' <summary>Starts Foxtrot64.exe from the given folder.</summary>
    Public Function StartFoxtrot64Exe(ByVal strExePath As String, ByVal strArguments As String) As Boolean
        Try
            Dim strExe As String = FinishPath(strExePath, "Foxtrot64.exe")
            If Not File.Exists(strExe) Then Return False
            mobjFoxtrot64 = RunProgram(strExe, strArguments)
            Return mobjFoxtrot64 IsNot Nothing
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>Ends the running Foxtrot64.exe; with blnWaitForExit it waits for the end.</summary>
    Public Function CloseFoxtrot64Exe(Optional ByVal blnWaitForExit As Boolean = False) As Boolean
        Try
            Dim lstFound As List(Of Process) = FindProcesses("Foxtrot64.exe")
            If mobjFoxtrot64 IsNot Nothing AndAlso Not mobjFoxtrot64.HasExited Then lstFound.Add(mobjFoxtrot64)
            For Each objProc As Process In lstFound
                If Not objProc.HasExited Then
                    objProc.Kill()
                    If blnWaitForExit Then objProc.WaitForExit(10000)
                End If
            Next
            mobjFoxtrot64 = Nothing
            Return True
        Catch ex As Exception
            TraceError(ex)
            Return False
        End Try
    End Function

    ''' <summary>True when the program runs from its built .exe.</summary>
    Public Function RunningAsEXE() As Boolean
        Dim objEntry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        Return objEntry IsNot Nothing AndAlso objEntry.Location.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Version of the running program, "major.minor.build.revision".</summary>
    Public Function GetApplicationVersion() As String
        Dim objEntry As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
        Return objEntry.GetName().Version.ToString()
    End Function

    ''' <summary>64-bit, or (the one other value, 1) 32-bit, which FOXEnum names only where the code uses it.</summary>
    Public Function GetOperatingSystemBitness() As genmOperatingSystemBitness
        Return If(Environment.Is64BitOperatingSystem, genmOperatingSystemBitness.genmOperatingSystemBitness_64Bit, CType(1, genmOperatingSystemBitness))
    End Function

    ' ============================ services ============================
    ' Services here are Mono services (mono-service, one lock file /tmp/<name>.lock or a process
    ' whose command line names the service's program) and systemd units.

    Private Shared Function FindServiceProcess(ByVal strService As String) As Process
        For Each objProc As Process In Process.GetProcesses()
            Try
                Dim strCmd As String = "/proc/" & objProc.Id & "/cmdline"
                If Not File.Exists(strCmd) Then Continue For
                Dim strLine As String = File.ReadAllText(strCmd).Replace(ControlChars.NullChar, " "c)
                If strLine.Contains("mono-service") AndAlso strLine.IndexOf(strService, StringComparison.OrdinalIgnoreCase) >= 0 Then Return objProc
            Catch ex As Exception
            End Try
        Next
        Return Nothing
    End Function

    Private Shared Function ServiceUnitExists(ByVal strService As String) As Boolean
        For Each strDir As String In {"/etc/systemd/system", "/lib/systemd/system", "/usr/lib/systemd/system"}
            If File.Exists(Path.Combine(strDir, strService & ".service")) Then Return True
        Next
        Return False
    End Function

    ''' <summary>True when the service runs or is installed; objController gets a controller of it.</summary>
    Public Function ServiceExists(ByVal strService As String, Optional ByRef objController As ServiceController = Nothing) As Boolean
        If FindServiceProcess(strService) Is Nothing AndAlso Not ServiceUnitExists(strService) Then Return False
        Try
            objController = New ServiceController(strService)
        Catch ex As Exception
            objController = Nothing
        End Try
        Return True
    End Function

    ''' <summary>True when the service runs; strStatus gets "Running" or "Stopped".</summary>
    Public Function IsServiceRunning(ByVal strService As String, Optional ByRef strStatus As String = "") As Boolean
        Dim blnRunning As Boolean = FindServiceProcess(strService) IsNot Nothing
        strStatus = If(blnRunning, ServiceControllerStatus.Running.ToString(), ServiceControllerStatus.Stopped.ToString())
        Return blnRunning
    End Function

    ''' <summary>
    ''' Brings a Mono service to the state asked for: stop (SIGTERM), pause (SIGUSR1), continue
    ''' (SIGUSR2). Running succeeds when it runs already; a stopped service cannot be started from here.
    ''' </summary>
    Public Function SetServiceState(ByVal strService As String, ByVal enmState As ServiceControllerStatus, ByRef strError As String,
                                    Optional ByVal blnEnforceTimeout As Boolean = False, Optional ByVal intTimeoutSecs As Integer = 30) As Boolean
        strError = ""
        Dim objProc As Process = FindServiceProcess(strService)
        Select Case enmState
            Case ServiceControllerStatus.Running
                If objProc IsNot Nothing Then
                    Process.Start(New ProcessStartInfo("kill", "-USR2 " & objProc.Id) With {.UseShellExecute = False}).WaitForExit()
                    Return True
                End If
                strError = "The service '" & strService & "' is not running and cannot be started from here."
                Return False
            Case ServiceControllerStatus.Stopped
                If objProc Is Nothing Then Return True
                Process.Start(New ProcessStartInfo("kill", "-TERM " & objProc.Id) With {.UseShellExecute = False}).WaitForExit()
                If objProc.WaitForExit(If(blnEnforceTimeout, intTimeoutSecs, 30) * 1000) Then Return True
                strError = "The service '" & strService & "' did not stop in time."
                Return False
            Case ServiceControllerStatus.Paused
                If objProc Is Nothing Then
                    strError = "The service '" & strService & "' is not running."
                    Return False
                End If
                Process.Start(New ProcessStartInfo("kill", "-USR1 " & objProc.Id) With {.UseShellExecute = False}).WaitForExit()
                Return True
            Case Else
                strError = "The state " & enmState.ToString() & " cannot be set."
                Return False
        End Select
    End Function

    ''' <summary>Startup type of a service; this system keeps none for Mono services, so only the error is set.</summary>
    Public Function SetServiceStartupState(ByVal strService As String, ByVal enmStartMode As ServiceStartMode, ByRef strError As String) As Boolean
        strError = "The startup type of the service '" & strService & "' cannot be changed on this system."
        Return False
    End Function

    ' ============================ windows, screen, dialogs ============================

    Public Function ActivateWindow(ByVal hWnd As IntPtr) As Boolean
        Dim objForm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If objForm Is Nothing Then Return False
        If objForm.WindowState = FormWindowState.Minimized Then objForm.WindowState = FormWindowState.Normal
        objForm.Activate()
        Return True
    End Function

    Public Function SetFocus(ByVal hWnd As IntPtr) As Boolean
        Dim objControl As Control = Control.FromHandle(hWnd)
        Return objControl IsNot Nothing AndAlso objControl.Focus()
    End Function

    ''' <summary>Pixels across to twips (1440 per inch) at the screen's resolution.</summary>
    Public Function ConvertPixelsXToTwips(ByVal intPixels As Integer) As Integer
        Using objBmp As New Bitmap(1, 1), objGraphics As Graphics = Graphics.FromImage(objBmp)
            Return CInt(intPixels * 1440 / If(objGraphics.DpiX > 0, objGraphics.DpiX, 96))
        End Using
    End Function

    ''' <summary>Device names of the monitors.</summary>
    Public Function GetMonitors() As List(Of String)
        Return Screen.AllScreens.Select(Function(objScreen) objScreen.DeviceName).ToList()
    End Function

    ''' <summary>Sets a monitor's resolution on the workstation stand-in (never this machine's display).</summary>
    Public Function SetResolution(ByVal strMonitor As String, ByVal intWidth As Integer, ByVal intHeight As Integer) As Boolean
        If intWidth <= 0 OrElse intHeight <= 0 OrElse Not GetMonitors().Contains(strMonitor) Then Return False
        FOXWin32API.CWorkstationStandIn.SetResolution(strMonitor, intWidth, intHeight)
        Return True
    End Function

    ''' <summary>Asks for a file to open. Filters are "text|pattern" pairs; intSelectedFilter gets the 1-based filter chosen.</summary>
    Public Function PromptForOpenFileName(ByVal hWnd As Integer, ByVal strTitle As String, Optional ByVal strInitialDir As String = "", Optional ByVal strFilter As String = "",
                                          Optional ByRef strFileName As String = "", Optional ByVal strDefaultExt As String = "",
                                          Optional ByVal blnFileMustExist As Boolean = True, Optional ByVal blnPathMustExist As Boolean = True,
                                          Optional ByVal intFilterIndex As Integer = 1, Optional ByRef intSelectedFilter As Integer = 0,
                                          Optional ByRef strFileTitle As String = "", Optional ByVal blnMultiSelect As Boolean = False) As Boolean
        Using dlgOpen As New OpenFileDialog With {.Title = strTitle, .InitialDirectory = LocalPath(strInitialDir), .Filter = strFilter, .DefaultExt = strDefaultExt,
                                                  .CheckFileExists = blnFileMustExist, .CheckPathExists = blnPathMustExist, .FilterIndex = Math.Max(1, intFilterIndex), .Multiselect = blnMultiSelect}
            If dlgOpen.ShowDialog(Control.FromHandle(New IntPtr(hWnd))) <> DialogResult.OK Then Return False
            strFileName = dlgOpen.FileName
            strFileTitle = Path.GetFileName(dlgOpen.FileName)
            intSelectedFilter = dlgOpen.FilterIndex
            Return True
        End Using
    End Function

    ''' <summary>Asks for a file to save to.</summary>
    Public Function PromptForSaveFileName(ByVal hWnd As Integer, ByVal strTitle As String, Optional ByVal strInitialDir As String = "", Optional ByVal strFilter As String = "",
                                          Optional ByRef strFileName As String = "", Optional ByVal strDefaultExt As String = "",
                                          Optional ByVal blnOverwritePrompt As Boolean = True, Optional ByVal blnPathMustExist As Boolean = True,
                                          Optional ByRef strFileTitle As String = "") As Boolean
        Using dlgSave As New SaveFileDialog With {.Title = strTitle, .InitialDirectory = LocalPath(strInitialDir), .Filter = strFilter, .DefaultExt = strDefaultExt,
                                                  .OverwritePrompt = blnOverwritePrompt, .CheckPathExists = blnPathMustExist, .FileName = strFileName}
            If dlgSave.ShowDialog(Control.FromHandle(New IntPtr(hWnd))) <> DialogResult.OK Then Return False
            strFileName = dlgSave.FileName
            strFileTitle = Path.GetFileName(dlgSave.FileName)
            Return True
        End Using
    End Function

    ''' <summary>Opens the help file with the desktop's viewer; strError is set when the file is missing or cannot be opened.</summary>
    Public Function DisplayHelp(ByVal strHelpFile As String, ByVal strArticle As String, ByVal hWnd As IntPtr, ByRef strError As String) As Boolean
        If Not File.Exists(LocalPath(strHelpFile)) Then
            strError = "The help file '" & strHelpFile & "' was not found."
            Return False
        End If
        Try
            Process.Start(New ProcessStartInfo(LocalPath(strHelpFile)) With {.UseShellExecute = True})
            strError = ""
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ' ============================ workstation and user ============================

    ''' <summary>False while the workstation stand-in is locked.</summary>
    Public Function IsWorkstationUnlocked() As Boolean
        Return Not FOXWin32API.CWorkstationStandIn.IsLocked
    End Function

    ''' <summary>Unlocking needs the suite's credential provider: here the workstation stand-in, while it is on.</summary>
    Public Function IsUnlockWorkstationRunnable() As Boolean
        Return IsFoxtrotCredentialProviderInstalled() AndAlso IsFoxtrotCredentialProviderRegistered()
    End Function

    Public Function IsFoxtrotCredentialProviderInstalled() As Boolean
        Return True
    End Function

    Public Function IsFoxtrotCredentialProviderRegistered() As Boolean
        Return FOXWin32API.CWorkstationStandIn.CredentialProviderOn
    End Function

    ''' <summary>Turns the workstation stand-in's credential provider off while the unlock feature is blocked.</summary>
    Public Sub ToggleCredentialProvider(ByVal blnBlocked As Boolean)
        FOXWin32API.CWorkstationStandIn.CredentialProviderOn = Not blnBlocked
        FOXWin32API.CWorkstationStandIn.RecordAction("CredentialProvider " & If(blnBlocked, "Off", "On"))
    End Sub

    ''' <summary>
    ''' True when the user may administer this machine (root, or a member of sudo/wheel/admin);
    ''' enmStatus tells whether the program runs with those rights (root) or not.
    ''' </summary>
    Public Function IsLocalAdmin(ByRef enmStatus As FOXWin32API.genmUserStatus) As Boolean
        Dim strUser As String = Environment.UserName
        If strUser = "root" Then
            enmStatus = FOXWin32API.genmUserStatus.UserIsAdmin
            Return True
        End If
        Try
            For Each strLine As String In File.ReadAllLines("/etc/group")
                Dim aryParts() As String = strLine.Split(":"c)
                If aryParts.Length >= 4 AndAlso {"sudo", "wheel", "admin"}.Contains(aryParts(0)) AndAlso aryParts(3).Split(","c).Contains(strUser) Then
                    enmStatus = FOXWin32API.genmUserStatus.UserIsStandardNoAdmin
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
        enmStatus = FOXWin32API.genmUserStatus.UserStatusUnknown
        Return False
    End Function

    ' Idle time: the pointer position is sampled on each call; input seen is its movement.
    Private Shared mptLastPointer As Point
    Private Shared mdtLastInput As DateTime = DateTime.Now

    ''' <summary>Milliseconds since the pointer last moved (as seen between calls).</summary>
    Public Function GetSystemIdleTime() As Long
        Dim ptNow As Point = Control.MousePosition
        If ptNow <> mptLastPointer Then
            mptLastPointer = ptNow
            mdtLastInput = DateTime.Now
        End If
        Return CLng((DateTime.Now - mdtLastInput).TotalMilliseconds)
    End Function

    ''' <summary>The file name behind a semaphore handle (a FileStream or a path); False for no handle.</summary>
    Public Function GetSemaphoreFileName(ByVal objHandle As Object, ByRef strFileName As String) As Boolean
        If TypeOf objHandle Is FileStream Then
            strFileName = CType(objHandle, FileStream).Name
        ElseIf TypeOf objHandle Is String AndAlso CStr(objHandle) <> "" Then
            strFileName = CStr(objHandle)
        Else
            Return False
        End If
        Return True
    End Function

    ' ============================ zip ============================

    ''' <summary>
    ''' Adds the files of a folder (with its subfolders) to a zip file. Returns 0, 1 (folder not
    ''' found), 3 (not a .zip name), 5 (duplicate entry when the mode asks to stop) or -1 (error, strDescription).
    ''' </summary>
    Public Function ZipDirectory(ByVal strZipFile As String, ByVal strFolder As String, ByVal blnOption As Boolean, ByVal intDuplicateMode As Integer, ByRef strDescription As String) As Integer
        Dim strDir As String = LocalPath(strFolder).TrimEnd(Path.DirectorySeparatorChar)
        If Not Directory.Exists(strDir) Then Return 1
        Dim strBase As String = Path.GetDirectoryName(Path.GetFullPath(strDir))
        Return AddToZip(strZipFile, Directory.GetFiles(strDir, "*", SearchOption.AllDirectories), strBase, intDuplicateMode, strDescription)
    End Function

    ''' <summary>Adds one file to a zip file; 2 when the file is not found, else as ZipDirectory.</summary>
    Public Function ZipFile(ByVal strZipFile As String, ByVal strFile As String, ByVal blnOption As Boolean, ByVal intDuplicateMode As Integer, ByRef strDescription As String) As Integer
        If Not File.Exists(LocalPath(strFile)) Then Return 2
        Return AddToZip(strZipFile, {Path.GetFullPath(LocalPath(strFile))}, Path.GetDirectoryName(Path.GetFullPath(LocalPath(strFile))), intDuplicateMode, strDescription)
    End Function

    ' Duplicate modes: 0 replaces the entry, 1 keeps the existing entry, 2 stops with code 5.
    Private Function AddToZip(ByVal strZipFile As String, ByVal aryFiles() As String, ByVal strBase As String, ByVal intDuplicateMode As Integer, ByRef strDescription As String) As Integer
        strZipFile = LocalPath(strZipFile)
        If Not strZipFile.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then Return 3
        Try
            Using objZip As ZipArchive = System.IO.Compression.ZipFile.Open(strZipFile, If(File.Exists(strZipFile), ZipArchiveMode.Update, ZipArchiveMode.Create))
                For Each strFile As String In aryFiles
                    Dim strEntry As String = Path.GetFullPath(strFile).Substring(strBase.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, "/"c)
                    Dim objOld As ZipArchiveEntry = If(objZip.Mode = ZipArchiveMode.Create, Nothing, objZip.GetEntry(strEntry))
                    If objOld IsNot Nothing Then
                        If intDuplicateMode = 2 Then Return 5
                        If intDuplicateMode = 1 Then Continue For
                        objOld.Delete()
                    End If
                    objZip.CreateEntryFromFile(strFile, strEntry)
                Next
            End Using
            Return 0
        Catch ex As Exception
            strDescription = ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Extracts every entry of a zip file into a folder (created when missing). Duplicate modes
    ''' as for zipping: replace, keep, or stop with CustomError2 when a file exists already.
    ''' </summary>
    Public Function UnzipAllFiles(ByVal strExportPath As String, ByVal strZipFile As String, ByVal intDuplicateMode As Integer) As genmWin32Error_Lib_UnZip
        Dim strDir As String = LocalPath(strExportPath)
        If String.IsNullOrWhiteSpace(strDir) OrElse strDir.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then Return genmWin32Error_Lib_UnZip.InvalidPath
        If Not File.Exists(LocalPath(strZipFile)) Then Return genmWin32Error_Lib_UnZip.FileNotFound
        Try
            Directory.CreateDirectory(strDir)
            Using objZip As ZipArchive = System.IO.Compression.ZipFile.OpenRead(LocalPath(strZipFile))
                If intDuplicateMode = 2 AndAlso objZip.Entries.Any(Function(e) e.Name <> "" AndAlso File.Exists(Path.Combine(strDir, e.FullName))) Then Return genmWin32Error_Lib_UnZip.CustomError2
                For Each objEntry As ZipArchiveEntry In objZip.Entries
                    Dim strTarget As String = Path.GetFullPath(Path.Combine(strDir, objEntry.FullName))
                    If Not strTarget.StartsWith(Path.GetFullPath(strDir)) Then Return genmWin32Error_Lib_UnZip.CustomError1
                    If objEntry.Name = "" Then
                        Directory.CreateDirectory(strTarget)
                        Continue For
                    End If
                    If File.Exists(strTarget) AndAlso intDuplicateMode = 1 Then Continue For
                    Directory.CreateDirectory(Path.GetDirectoryName(strTarget))
                    objEntry.ExtractToFile(strTarget, True)
                Next
            End Using
            Return genmWin32Error_Lib_UnZip.Success
        Catch ex As InvalidDataException
            Return genmWin32Error_Lib_UnZip.UnableToLoad
        Catch ex As Exception
            TraceError(ex)
            Return genmWin32Error_Lib_UnZip.FileNotExtract
        End Try
    End Function

    ' ============================ ODBC ============================

    Private Shared Function OpenOdbc(ByVal strDSN As String) As Data.Odbc.OdbcConnection
        Dim objCon As New Data.Odbc.OdbcConnection(If(strDSN.Contains("="), strDSN, "DSN=" & strDSN))
        objCon.Open()
        Return objCon
    End Function

    ''' <summary>True when an ODBC connection opens with this connection text or DSN name.</summary>
    Public Function ValidateDSN(ByVal strDSN As String, Optional ByRef strError As String = "") As Boolean
        Try
            Using objCon As Data.Odbc.OdbcConnection = OpenOdbc(strDSN)
                Return True
            End Using
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Runs one SQL statement over ODBC; strError gets the driver's message on failure.</summary>
    Public Function ExecuteSQLStatement(ByVal strDSN As String, ByVal strSQL As String, ByRef strError As String) As Boolean
        Try
            Using objCon As Data.Odbc.OdbcConnection = OpenOdbc(strDSN), objCmd As New Data.Odbc.OdbcCommand(strSQL, objCon)
                objCmd.ExecuteNonQuery()
            End Using
            strError = ""
            Return True
        Catch ex As Exception
            strError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The user tables of an ODBC source, separated by commas.</summary>
    Public Function GetODBCTableNames(ByVal strDSN As String) As String
        Try
            Using objCon As Data.Odbc.OdbcConnection = OpenOdbc(strDSN)
                Dim lstNames As New List(Of String)
                For Each objRow As DataRow In objCon.GetSchema("Tables").Rows
                    If CStr(objRow("TABLE_TYPE")) = "TABLE" Then lstNames.Add(CStr(objRow("TABLE_NAME")))
                Next
                Return String.Join(",", lstNames)
            End Using
        Catch ex As Exception
            TraceError(ex)
            Return ""
        End Try
    End Function

    Public Function SQLDisconnect(ByVal lngConHandle As IntPtr) As Boolean
        Return lngConHandle <> IntPtr.Zero
    End Function

    Public Function SQLFreeConnection(ByVal lngConHandle As IntPtr, ByVal intOption As Integer) As Boolean
        Return lngConHandle <> IntPtr.Zero
    End Function

End Class
