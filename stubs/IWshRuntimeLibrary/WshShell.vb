' Stand-in for Windows Script Host's shell object (wshom.ocx), with the members the project calls.
' A shortcut is saved as a small text file at its path that names its target.
Namespace IWshRuntimeLibrary
    Public Interface IWshShortcut
        Property TargetPath As String
        ReadOnly Property FullName As String
        Sub Save()
    End Interface

    Public Class WshShell
        ''' <summary>A shortcut held in memory until Save; the path must end in .lnk or .url.</summary>
        Public Function CreateShortcut(ByVal strPathLink As String) As Object
            Dim strExt As String = System.IO.Path.GetExtension(strPathLink).ToLowerInvariant
            If strExt <> ".lnk" AndAlso strExt <> ".url" Then Throw New ArgumentException("The shortcut path must end with .lnk or .url.", NameOf(strPathLink))
            Return New CShortcut(strPathLink)
        End Function
    End Class

    Friend Class CShortcut : Implements IWshShortcut
        Private ReadOnly mstrFullName As String

        Public Sub New(ByVal strFullName As String)
            mstrFullName = strFullName
        End Sub

        Public Property TargetPath As String = "" Implements IWshShortcut.TargetPath

        Public ReadOnly Property FullName As String Implements IWshShortcut.FullName
            Get
                Return mstrFullName
            End Get
        End Property

        Public Sub Save() Implements IWshShortcut.Save
            System.IO.File.WriteAllText(mstrFullName, "[Shortcut]" & vbCrLf & "TargetPath=" & TargetPath & vbCrLf)
        End Sub
    End Class
End Namespace
