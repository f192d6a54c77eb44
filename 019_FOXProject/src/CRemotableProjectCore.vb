Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' The copy of a project that the hub sends to a bot: the project file's content, by value.
''' </summary>
<Serializable>
Public Class CRemotableProjectCore

    Private mstrProjectName As String
    Private maryProjectFile() As Byte

    Public Sub New(ByVal objProject As CProject)
        mstrProjectName = objProject.ProjectName
        Using objStream As New MemoryStream
            Dim objFormatter As New BinaryFormatter
            objFormatter.Serialize(objStream, modProjectFile.WriteProject(objProject))
            maryProjectFile = objStream.ToArray
        End Using
    End Sub

End Class
