''' <summary>
''' The session's search over the project's actions, given the action definitions and the project.
''' </summary>
Public Class CEngine_Search : Implements IDisposable
    Public Property ActionDefs As FOXProject.CActionDefs
    Public Property Project As FOXProject.CProject
    Public Property Diag As FOXDiag.CDiag

    Public Sub Dispose() Implements IDisposable.Dispose
        ActionDefs = Nothing
        Project = Nothing
        Diag = Nothing
    End Sub
End Class
