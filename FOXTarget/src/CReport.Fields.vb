''' <summary>
''' The field the report's pieces trace through; Diag sets it.
''' </summary>
Partial Public Class CReport
    Private mobjDiag As FOXDiag.CDiag
End Class
