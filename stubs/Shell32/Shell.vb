' Stand-in for the Windows shell's COM object (Microsoft Shell Controls and Automation), with the
' one member the project calls. Under Mono there is no Windows shell.
Namespace Shell32
    Public Class Shell
        ''' <summary>Minimises every window the program has open.</summary>
        Public Sub MinimizeAll()
            For Each objForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                objForm.WindowState = System.Windows.Forms.FormWindowState.Minimized
            Next
        End Sub
    End Class
End Namespace
