Option Strict Off
Option Explicit On

Imports System.IO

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
            modProjectFile.NewFormatter().Serialize(objStream, modProjectFile.WriteProject(objProject))
            maryProjectFile = objStream.ToArray
        End Using
    End Sub

    ''' <summary>
    ''' Writes the project file it carries, for the bot to open.
    ''' </summary>
    Public Sub SaveToFile(ByVal strPath As String)
        File.WriteAllBytes(strPath, maryProjectFile)
    End Sub

End Class
