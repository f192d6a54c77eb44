''' <summary>
''' The file and window helpers CDiag uses.
''' </summary>
Public Class CHelper

    ''' <summary>
    ''' The folder of the running program, ending with a separator.
    ''' </summary>
    Public Function GetLocalExePath() As String
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>
    ''' Mono's WinForms has no desktop window handle to own a dialog, so this gives IntPtr.Zero and
    ''' the save dialog opens without an owner.
    ''' </summary>
    Public Function GetDesktopWindowHandle() As IntPtr
        Return IntPtr.Zero
    End Function

    Public Function FileExists(ByVal strFullPath As String) As Boolean
        Return Not String.IsNullOrEmpty(strFullPath) AndAlso IO.File.Exists(strFullPath)
    End Function

    ''' <summary>
    ''' True for a rooted path with a file name, valid characters and an existing folder.
    ''' </summary>
    Public Function IsValidFullPath(ByVal strFullPath As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(strFullPath) Then Return False
            If strFullPath.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 Then Return False
            If Not IO.Path.IsPathRooted(strFullPath) Then Return False
            If IO.Path.GetFileName(strFullPath) = "" Then Return False
            Return IO.Directory.Exists(IO.Path.GetDirectoryName(IO.Path.GetFullPath(strFullPath)))
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
