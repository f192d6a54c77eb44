''' <summary>
''' Facts about the machine and the signed-in user that the history log and trace headers record.
''' </summary>
Public Class CGeneric_Environment

    Public Function GetLocalComputerName() As String
        Return Environment.MachineName
    End Function

    Public Function GetDomainName() As String
        Return Environment.UserDomainName
    End Function

    Public Function GetWindowsUsername() As String
        Return Environment.UserName
    End Function

    Public Function GetOSName() As String
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32NT, PlatformID.Win32Windows, PlatformID.Win32S, PlatformID.WinCE
                Return "Windows"
            Case PlatformID.MacOSX
                Return "macOS"
            Case Else
                Return "Unix"
        End Select
    End Function

    Public Function GetOSVersion() As String
        Return Environment.OSVersion.Version.ToString
    End Function

    ''' <summary>
    ''' The browser whose version GetIEVersion reports, or "" when none is installed.
    ''' </summary>
    Public Function GetIEName() As String
        If GetIEVersion(True) = "" Then Return ""
        Return "Internet Explorer"
    End Function

    ''' <summary>
    ''' The installed browser version from the registry: the full version, or only the major number
    ''' when blnFullVersion is False. "" when there is none.
    ''' </summary>
    Public Function GetIEVersion(Optional ByVal blnFullVersion As Boolean = True) As String
        Dim strVersion As String = ""
        Try
            Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Internet Explorer")
                If objKey IsNot Nothing Then
                    strVersion = CStr(objKey.GetValue("svcVersion", ""))
                    If strVersion = "" Then strVersion = CStr(objKey.GetValue("Version", ""))
                End If
            End Using
        Catch ex As Exception
            strVersion = ""
        End Try
        If Not blnFullVersion AndAlso strVersion.Contains(".") Then strVersion = strVersion.Substring(0, strVersion.IndexOf("."c))
        Return strVersion
    End Function
End Class
