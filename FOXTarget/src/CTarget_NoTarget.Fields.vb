''' <summary>
''' The fields every piece of CTarget_NoTarget uses; Diag, DataEng and SessionSettings set them.
''' </summary>
Partial Public Class CTarget_NoTarget
    Private mobjDiag As FOXDiag.CDiag
    Private mobjDataEng As FOXCore.CEngine_Database
    Private mobjSessionSettings As FOXCore.CSessionSettings
End Class
