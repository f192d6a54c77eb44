''' <summary>The Win32 OPENFILENAME structure as the code fills it.</summary>
Public Structure OPENFILENAME
    Public lStructSize As Integer
    Public hwndOwner As IntPtr
    Public hInstance As IntPtr
    Public lpstrFilter As String
    Public lpstrCustomFilter As String
    Public nMaxCustFilter As Integer
    Public nFilterIndex As Integer
    Public lpstrFile As String
    Public nMaxFile As Integer
    Public lpstrFileTitle As String
    Public nMaxFileTitle As Integer
    Public lpstrInitialDir As String
    Public lpstrTitle As String
    Public flags As Integer
    Public nFileOffset As Short
    Public nFileExtension As Short
    Public lpstrDefExt As String
End Structure

Public Module modWin32

    ''' <summary>
    ''' GetOpenFileName through the managed file dialog: the filter pairs are separated by null
    ''' characters; lpstrFile gets the chosen path.
    ''' </summary>
    Public Function GetOpenFileName(ByRef udtOFN As OPENFILENAME) As Boolean
        ' Empty entries are dropped, so the closing double null of a Win32 filter leaves no empty
        ' pair: "Text" NUL "*.txt" NUL NUL splits into {"Text", "*.txt"} and is joined as
        ' "Text|*.txt". With fewer than two parts the dialog gets no filter.
        Dim aryFilter() As String = If(udtOFN.lpstrFilter, "").Split({ControlChars.NullChar}, StringSplitOptions.RemoveEmptyEntries)
        ' FilterIndex is one-based here, so 0 or a negative index becomes 1; files must exist only
        ' when bit &H1000 of flags is set.
        Using dlgOpen As New OpenFileDialog With {.Title = udtOFN.lpstrTitle, .InitialDirectory = udtOFN.lpstrInitialDir,
                                                  .DefaultExt = udtOFN.lpstrDefExt, .Filter = If(aryFilter.Length >= 2, String.Join("|", aryFilter), ""),
                                                  .FilterIndex = Math.Max(1, udtOFN.nFilterIndex), .CheckFileExists = (udtOFN.flags And &H1000) <> 0}
            ' Any result other than OK returns False with udtOFN left as it came in.
            If dlgOpen.ShowDialog(Control.FromHandle(udtOFN.hwndOwner)) <> DialogResult.OK Then Return False
            udtOFN.lpstrFile = dlgOpen.FileName
            udtOFN.lpstrFileTitle = IO.Path.GetFileName(dlgOpen.FileName)
            ' The index is written back so the caller learns which filter was in use.
            udtOFN.nFilterIndex = dlgOpen.FilterIndex
            Return True
        End Using
    End Function

End Module
